''' <summary>
''' A read-only grid of journal entries: the rows of its DataContext (a list or a table view), one
''' column a field; SelectedItem is the row chosen.
''' </summary>
Public Class JournalView
    Inherits UserControl

#Region "Dependency properties"
    ''' <summary>The row chosen in the grid; binds two-way by default.</summary>
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty =
        DependencyProperty.Register("SelectedItem", GetType(Object), GetType(JournalView), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Property SelectedItem As Object
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property
#End Region

    Public Sub New()
        Dim grid As New DataGrid With {.IsReadOnly = True, .CanUserAddRows = False, .AutoGenerateColumns = True}
        grid.SetBinding(ItemsControl.ItemsSourceProperty, New System.Windows.Data.Binding())
        grid.SetBinding(Primitives.Selector.SelectedItemProperty, New System.Windows.Data.Binding("SelectedItem") With {.Source = Me, .Mode = System.Windows.Data.BindingMode.TwoWay})
        Content = grid
    End Sub

End Class
