''' <summary>
''' A read-only grid of journal entries: the rows of its DataContext (a list or a table view), one
''' column a field.
''' </summary>
Public Class JournalView
    Inherits UserControl

    Public Sub New()
        Dim grid As New DataGrid With {.IsReadOnly = True, .CanUserAddRows = False, .AutoGenerateColumns = True}
        grid.SetBinding(ItemsControl.ItemsSourceProperty, New System.Windows.Data.Binding())
        Content = grid
    End Sub

End Class
