''' <summary>
''' Interaction logic for ViolationDefinitions.xaml
''' </summary>
Partial Public Class ViolationDefinitionsView
  Inherits ViewBase
End Class
