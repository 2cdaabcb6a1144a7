' Code-behind pairing a ViewBase-derived view with a separate class that holds an empty combo-box
' selection handler.
Imports Tormevo.Framework.BaseClasses
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports Tormevo.Clinic.Model.Common
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class VendorMonitoringVisitView
    Inherits ViewBase

End Class

Partial Public Class VendorMonitoringVisit
    ''' <summary>
    ''' Runs on each selection change but performs no action.
    ''' </summary>
    Private Sub TypeAheadComboBox_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)

    End Sub
End Class
