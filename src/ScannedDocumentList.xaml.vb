' On load, splits the parent's height between the image viewer and the document grid.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ScannedDocumentList

    Private Sub UserControl_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim lControlParent As DependencyObject = Me.Parent
        If Me.Parent IsNot Nothing Then
            Dim lFrameworkElement = DirectCast(Me.Parent, FrameworkElement)
            Dim lHeight = lFrameworkElement.ActualHeight
            If lHeight > 0 AndAlso Me.dgDocList.ActualHeight > 0 Then
                ' A fixed 130 is set aside besides the grid, e.g. parent 600 and grid 300 leave
                ' 170.
                Dim lImageHeight = lHeight - 130 - Me.dgDocList.ActualHeight
                ' Under 270 the image keeps 270, and the grid becomes parent minus 410 once the
                ' parent exceeds 450.
                If lImageHeight < 270 Then
                    Me.imageViewer.Height = 270
                    If lHeight > 450 Then Me.dgDocList.Height = lHeight - 410
                Else
                    Me.imageViewer.Height = lImageHeight
                End If
            End If
        End If
    End Sub

End Class
