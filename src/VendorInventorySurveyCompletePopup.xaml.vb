' WPF user control whose constructor only loads its paired XAML markup.
Imports System.Windows.Controls

Public Class VendorInventorySurveyCompletePopupView
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
