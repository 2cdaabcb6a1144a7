Imports System.Windows.Controls

Public Class VendorInvestigationView
    Inherits ViewBase

    ''' <summary>
    ''' Loads the XAML; constructor code may only touch controls after it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
