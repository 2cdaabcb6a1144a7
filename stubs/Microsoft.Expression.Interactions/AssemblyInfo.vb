' Stand-in for Microsoft.Expression.Interactions: maps the Blend interactions XAML namespace to the stand-in types.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.microsoft.com/expression/2010/interactions", "Microsoft.Expression.Interactivity.Layout")>
<Assembly: XmlnsPrefix("http://schemas.microsoft.com/expression/2010/interactions", "ei")>
