' Stand-in for Microsoft.Expression.Drawing: maps the Blend drawing XAML namespace to the stand-in types.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.microsoft.com/expression/2010/drawing", "Microsoft.Expression.Controls")>
<Assembly: XmlnsPrefix("http://schemas.microsoft.com/expression/2010/drawing", "ed")>
