' Stand-in for System.Windows.Interactivity: maps the Blend interactivity XAML namespace to the stand-in types.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.microsoft.com/expression/2010/interactivity", "System.Windows.Interactivity")>
<Assembly: XmlnsPrefix("http://schemas.microsoft.com/expression/2010/interactivity", "i")>
