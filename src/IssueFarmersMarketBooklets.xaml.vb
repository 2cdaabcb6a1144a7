' Code-behind for a XAML view; construction does nothing except build its markup-defined controls.
Imports System.Windows.Controls

Partial Public Class IssueFarmersMarketBooklets


    Public Sub New()
        InitializeComponent()
    End Sub
End Class
