''' <summary>
''' The results area of the communication screens, bound to a SearchResults: a read-only grid of its
''' rows under a button that runs its command.
''' </summary>
Public Class CommunicationResultsGrid
    Inherits DockPanel

    Public Sub New()
        Dim commandButton As New Button With {.HorizontalAlignment = HorizontalAlignment.Left, .Margin = New Thickness(0, 0, 0, 4), .MinWidth = 80}
        commandButton.SetBinding(Button.CommandProperty, New Binding("Command"))
        commandButton.SetBinding(Button.ContentProperty, New Binding("CommandText"))
        DockPanel.SetDock(commandButton, Dock.Top)
        Children.Add(commandButton)
        Dim grid As New DataGrid With {.IsReadOnly = True, .AutoGenerateColumns = True}
        grid.SetBinding(DataGrid.ItemsSourceProperty, New Binding("Items"))
        Children.Add(grid)
    End Sub

End Class

''' <summary>Results of the communication queue search.</summary>
Public Class QueueResultsGrid
    Inherits CommunicationResultsGrid
End Class

''' <summary>The saved communication template subjects.</summary>
Public Class TemplateResultsGrid
    Inherits CommunicationResultsGrid
End Class

''' <summary>The saved communication types.</summary>
Public Class CommunicationTypesDataGrid
    Inherits CommunicationResultsGrid
End Class
