' Constructing the view runs InitializeComponent, building its XAML content on top of ViewBase.
Imports System.Windows

Public Partial Class ProcessConnector
    Inherits ViewBase
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
