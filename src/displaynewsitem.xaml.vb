' Code-behind for a single news item panel. It loads the XAML and sends hyperlink clicks to
' LaunchBrowser.OpenIEWindow with the link's target URI, then marks the navigation event handled.
Imports System.Windows.Documents
Imports System.Windows.Controls
Imports System.Windows.Navigation

Partial Public Class NewsItemPanel
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
        Dim link As Hyperlink = TryCast(sender, Hyperlink)
        If link IsNot Nothing Then
            Dim launchBrowser As LaunchBrowser = New LaunchBrowser
            launchBrowser.OpenIEWindow(link.NavigateUri.ToString())
            e.Handled = True
        End If
    End Sub
End Class
