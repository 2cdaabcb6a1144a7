Imports System.Windows
Imports System.Windows.Controls

Partial Public Class VendorMonitoringVisit
    ''' <summary>
    ''' Runs only when wired by name; the parameters must match SelectionChangedEventHandler.
    ''' </summary>
    Private Sub TypeAheadComboBox_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)

    End Sub
End Class
