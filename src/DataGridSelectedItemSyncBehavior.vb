Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity

''' <summary>
''' Behavior : Synchronizes individual DataGrid row selection when click events are converted to commands.
''' </summary>
Public Class DataGridSelectedItemSyncBehavior
    Inherits Behavior(Of DataGrid)
    ''' <summary>
    ''' Calls the update selected item method on load.
    ''' </summary>
    ''' <param name="sender">Sender object</param>
    ''' <param name="e">Argument object</param>
    Public Sub OnLoad(sender As Object, e As EventArgs)
        UpdateSelectedItem()
    End Sub
    ''' <summary>
    ''' Attach the Loaded event
    ''' </summary>
    Protected Overrides Sub OnAttached()
        MyBase.OnAttached()

        ' Loaded can be raised more than once, for example when the grid re-enters the visual
        ' tree, and each time the selected row is marked again.
        AddHandler AssociatedObject.Loaded, AddressOf OnLoad
    End Sub
    ''' <summary>
    ''' Detach the Loaded event
    ''' </summary>
    Protected Overrides Sub OnDetaching()
        MyBase.OnDetaching()

        RemoveHandler AssociatedObject.Loaded, AddressOf OnLoad
    End Sub

    ''' <summary>
    ''' Forces the DataGrid to refresh the row selection
    ''' </summary>
    Private Sub UpdateSelectedItem()
        ' nothing is selected, so there is no row to refresh
        If AssociatedObject.SelectedIndex < 0 Then
            Return
        End If

        ' check if the container for the SelectedIndex is null
        ' this indicates that refresh happened before the rows
        ' where regenerated and not all the rows are present in the 
        ' visual tree. 
        Dim row As DependencyObject = AssociatedObject.ItemContainerGenerator.ContainerFromIndex(AssociatedObject.SelectedIndex)
        ' This stays Nothing when the container is not a DataGridRow, and the method then returns.
        Dim gridRow As DataGridRow

        If row Is Nothing Then
            ' if container is null, get the container using the selected item
            Dim selectedItem = AssociatedObject.Items(AssociatedObject.SelectedIndex)
            ' The lookup by item is the fallback. When it also finds no container, the row has not
            ' been generated, and the method returns without retrying.
            Dim deferredContainer As DependencyObject = AssociatedObject.ItemContainerGenerator.ContainerFromItem(selectedItem)
            If deferredContainer Is Nothing Then
                Return
            End If

            gridRow = TryCast(deferredContainer, DataGridRow)
        Else
            gridRow = TryCast(row, DataGridRow)
        End If

        If gridRow Is Nothing Then
            Return
        End If

        ' Setting IsSelected to True while it is already True raises no change, so it is cleared
        ' first to force the selection to be applied again.
        gridRow.IsSelected = False
        gridRow.IsSelected = True
    End Sub
End Class
