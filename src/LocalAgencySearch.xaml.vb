''' <summary>
''' Interaction logic for LocalAgencySearch.xaml
''' </summary>
Partial Public Class LocalAgencySearchView

End Class
