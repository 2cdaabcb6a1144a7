''' <summary>
''' Swaps the colour scheme of the program: one colour-scheme dictionary at a time stands in the
''' application's resources.
''' </summary>
Public NotInheritable Class TemplateHelper

    Private Shared m_CurrentScheme As ResourceDictionary

    ''' <summary>
    ''' Replaces the colour scheme applied last (at first the one that Application.xaml merges,
    ''' found by its folder) by the dictionary at the pack URI.
    ''' </summary>
    Public Shared Sub ApplyTemplate(packUri As String)
        Dim scheme As New ResourceDictionary With {.Source = New Uri(packUri, UriKind.Relative)}
        Dim dictionaries = Application.Current.Resources.MergedDictionaries
        If m_CurrentScheme Is Nothing Then m_CurrentScheme = dictionaries.FirstOrDefault(Function(d) d.Source IsNot Nothing AndAlso d.Source.OriginalString.Contains("/ThemeColorSets/"))
        If m_CurrentScheme IsNot Nothing Then dictionaries.Remove(m_CurrentScheme)
        dictionaries.Add(scheme)
        m_CurrentScheme = scheme
    End Sub

End Class
