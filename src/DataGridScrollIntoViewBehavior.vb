' Keeps a DataGrid's selected row visible: once attached, every selection change that leaves a
' non-null SelectedItem forces a layout pass and then scrolls that item into view. Detaching
' unhooks the same handler.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Interactivity
Imports Tormevo.Clinic.ViewModel

Public Class DataGridScrollIntoViewBehavior
    Inherits Behavior(Of DataGrid)


    Protected Overrides Sub OnAttached()
        MyBase.OnAttached()
        AddHandler Me.AssociatedObject.SelectionChanged, New SelectionChangedEventHandler(AddressOf OnSelectionChanged)
    End Sub

    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If TypeOf sender Is DataGrid Then
            Dim dataGrid As DataGrid = DirectCast(sender, DataGrid)
            If dataGrid.SelectedItem Is Nothing Then Exit Sub
            ' Invoke runs synchronously when called on the grid's own thread, so the layout
            ' refresh and the scroll finish before the handler returns. Passing Nothing as the
            ' column brings the row into view without targeting any column.
            dataGrid.Dispatcher.Invoke(Sub()
                                           dataGrid.UpdateLayout()
                                           dataGrid.ScrollIntoView(dataGrid.SelectedItem, Nothing)
                                       End Sub)
        End If
    End Sub

    Protected Overrides Sub OnDetaching()
        MyBase.OnDetaching()
        RemoveHandler Me.AssociatedObject.SelectionChanged, New SelectionChangedEventHandler(AddressOf OnSelectionChanged)
    End Sub
End Class
