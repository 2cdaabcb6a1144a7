Namespace Framework.MarkupExtensions

    ''' <summary>
    ''' The culture the designer shows a localized view in; it does not change the culture at run time.
    ''' </summary>
    Public NotInheritable Class LocalizeDictionary

        Public Shared ReadOnly DesignCultureProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("DesignCulture", GetType(String), GetType(LocalizeDictionary))

        Public Shared Function GetDesignCulture(element As DependencyObject) As String
            Return CStr(element.GetValue(DesignCultureProperty))
        End Function

        Public Shared Sub SetDesignCulture(element As DependencyObject, value As String)
            element.SetValue(DesignCultureProperty, value)
        End Sub

    End Class

    ''' <summary>
    ''' Names the assembly and the resource dictionary (.resx) that a view's localized texts come from.
    ''' </summary>
    Public NotInheritable Class ResxLocalizationProvider

        Public Shared ReadOnly DefaultAssemblyProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("DefaultAssembly", GetType(String), GetType(ResxLocalizationProvider), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits))

        Public Shared ReadOnly DefaultDictionaryProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("DefaultDictionary", GetType(String), GetType(ResxLocalizationProvider), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits))

        Public Shared Function GetDefaultAssembly(element As DependencyObject) As String
            Return CStr(element.GetValue(DefaultAssemblyProperty))
        End Function

        Public Shared Sub SetDefaultAssembly(element As DependencyObject, value As String)
            element.SetValue(DefaultAssemblyProperty, value)
        End Sub

        Public Shared Function GetDefaultDictionary(element As DependencyObject) As String
            Return CStr(element.GetValue(DefaultDictionaryProperty))
        End Function

        Public Shared Sub SetDefaultDictionary(element As DependencyObject, value As String)
            element.SetValue(DefaultDictionaryProperty, value)
        End Sub

    End Class

End Namespace
