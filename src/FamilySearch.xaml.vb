''' <summary>
''' Interaction logic for FamilySearch.xaml
''' </summary>

Public Class FamilySearchPanel

End Class
