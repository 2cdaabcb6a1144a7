''' <summary>
''' Opens web pages, such as help and news links, in the user's browser.
''' </summary>
Public Class LaunchBrowser

    Public Sub OpenIEWindow(url As String)
        Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
    End Sub

End Class
