' Holds no logic beyond loading the XAML layout at construction time.
Imports System.Windows
Imports System.Windows.Controls

Public Partial Class IndividualEcoSocialSummaryControl
    Inherits UserControl


    Public Sub New()
        InitializeComponent()
    End Sub
End Class
