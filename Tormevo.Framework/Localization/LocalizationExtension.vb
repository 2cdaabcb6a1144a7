<Assembly: System.Windows.Markup.XmlnsDefinition("http://www.tormevo.org/schemas/framework/local/resources", "Tormevo.Framework.Localization")>

Namespace Tormevo.Framework.Localization

    ''' <summary>
    ''' Marks an element with the identifier of its text in the translations, so the text can be found
    ''' again for the element.
    ''' </summary>
    Public NotInheritable Class LocalizationExtension

        Public Shared ReadOnly IdentifierProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Identifier", GetType(String), GetType(LocalizationExtension))

        Public Shared Function GetIdentifier(element As DependencyObject) As String
            Return CStr(element.GetValue(IdentifierProperty))
        End Function

        Public Shared Sub SetIdentifier(element As DependencyObject, value As String)
            element.SetValue(IdentifierProperty, value)
        End Sub

    End Class

End Namespace
