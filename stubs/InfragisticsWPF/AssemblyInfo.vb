' Stand-in for the Infragistics WPF editors: maps the Infragistics editors XAML namespace to the stand-in types.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://infragistics.com/Editors", "Infragistics.Windows.Editors")>
<Assembly: XmlnsPrefix("http://infragistics.com/Editors", "igEditors")>
