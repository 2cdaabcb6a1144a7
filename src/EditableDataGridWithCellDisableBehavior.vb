' Behavior for a WPF DataGrid that makes the grid editable, refuses edits on cells that are
' disabled, read-only, or hold a CheckBox or RadioButton, and starts editing as soon as the
' current cell changes. CurrentCellChanged either focuses a Button found in the cell or calls
' BeginEdit, which raises BeginningEdit, where CanEditCell combines the enabled and read-only
' flags of grid, row, column, cell and content. PreparingCellForEdit hooks the editing TextBoxes
' so they take focus when loaded and select their text on focus. CellEditEnding and RowEditEnding
' turn each commit into an explicit CommitEdit, using the CommitCell and CommitRow flags so the
' nested event does not repeat it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interactivity
Imports System.Windows.Media

Public Class EditableDataGridWithCellDisableBehavior
    Inherits Behavior(Of DataGrid)

#Region "Variables"
    ''' <summary>
    ''' Re-entry flags for the commit handlers; each is True only between an explicit CommitEdit
    ''' call and the nested edit-ending event that call raises.
    ''' </summary>
    Private Property CommitCell As Boolean
    Private Property CommitRow As Boolean
#End Region

#Region "Overrides"

    ''' <summary>
    ''' HeadersVisibility and IsReadOnly are forced here, so values set on the grid before attaching
    ''' are overwritten.
    ''' </summary>
    Protected Overrides Sub OnAttached()
        Me.AssociatedObject.HeadersVisibility = DataGridHeadersVisibility.All
        Me.AssociatedObject.IsReadOnly = False
        AddHandler AssociatedObject.BeginningEdit, AddressOf BeginningEdit
        AddHandler AssociatedObject.CellEditEnding, AddressOf CellEditEnding
        AddHandler AssociatedObject.CurrentCellChanged, AddressOf CurrentCellChanged
        AddHandler AssociatedObject.PreparingCellForEdit, AddressOf PreparingCellForEdit
        AddHandler AssociatedObject.RowEditEnding, AddressOf RowEditEnding
        MyBase.OnAttached()
    End Sub

    ''' <summary>
    ''' Unhooks the same five handlers that OnAttached added, so the grid's events no longer
    ''' reference this behavior.
    ''' </summary>
    Protected Overrides Sub OnDetaching()
        RemoveHandler AssociatedObject.BeginningEdit, AddressOf BeginningEdit
        RemoveHandler AssociatedObject.CellEditEnding, AddressOf CellEditEnding
        RemoveHandler AssociatedObject.CurrentCellChanged, AddressOf CurrentCellChanged
        RemoveHandler AssociatedObject.PreparingCellForEdit, AddressOf PreparingCellForEdit
        RemoveHandler AssociatedObject.RowEditEnding, AddressOf RowEditEnding
        MyBase.OnDetaching()
    End Sub

#End Region

#Region "Get Stuff"

    Private Function GetCellContent(Row As DataGridRow, Column As DataGridColumn) As FrameworkElement
        If Row IsNot Nothing AndAlso Column IsNot Nothing Then
            Return Column.GetCellContent(Row)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' ContainerFromIndex returns Nothing when the cell's container has not been generated, as with
    ''' virtualized rows or columns; the grid is then scrolled to the cell and the lookup is tried
    ''' once more. A missing presenter makes the access throw, which is caught and treated as no
    ''' cell.
    ''' </summary>
    Private Function GetCell(Row As DataGridRow, Column As DataGridColumn) As DataGridCell
        Dim result As DataGridCell = Nothing
        If (Row IsNot Nothing) AndAlso (Column IsNot Nothing) Then

            Dim index = AssociatedObject.Columns.IndexOf(Column)
            Dim presenter = Row.GetVisualChild(Of DataGridCellsPresenter)()

            Try
                result = DirectCast(presenter.ItemContainerGenerator.ContainerFromIndex(index), DataGridCell)
            Catch
                result = Nothing
            End Try

            If result Is Nothing Then
                AssociatedObject.ScrollIntoView(Row, Column)
                Try
                    result = DirectCast(presenter.ItemContainerGenerator.ContainerFromIndex(index), DataGridCell)
                Catch
                    result = Nothing
                End Try
            End If

        End If
        Return result
    End Function

#End Region

#Region "Can"

    ''' <summary>
    ''' Starts from the grid's IsEnabled and IsReadOnly and narrows the result with each level it
    ''' finds: row enabled, column read-only, cell, then content. Example: grid enabled and
    ''' editable, column not read-only, but the cell content holds a CheckBox, so result becomes
    ''' False and the edit is refused. A null Row or Column skips that level, and GetCell and
    ''' GetCellContent then return Nothing.
    ''' </summary>
    Private Function CanEditCell(Optional ByVal Row As DataGridRow = Nothing, Optional ByVal Column As DataGridColumn = Nothing) As Boolean
        Dim result As Boolean = AssociatedObject.IsEnabled
        Dim isReadOnly As Boolean = AssociatedObject.IsReadOnly
        Dim Cell As DataGridCell = Nothing
        Dim content As FrameworkElement = Nothing
        If Row IsNot Nothing Then
            result = result AndAlso Row.IsEnabled
        End If
        If Column IsNot Nothing Then
            isReadOnly = isReadOnly OrElse Column.IsReadOnly
        End If
        ' Cell and content start as Nothing, so both lookups always run.
        If Cell Is Nothing Then
            Cell = GetCell(Row, Column)
        End If
        If Cell IsNot Nothing Then
            ' have the cell, so base behavior on the cell 
            result = result AndAlso Cell.IsEnabled
            isReadOnly = isReadOnly OrElse Cell.IsReadOnly
        End If
        If content Is Nothing Then
            content = GetCellContent(Row, Column)
        End If
        If content IsNot Nothing Then
            ' have the content, so base behavior on the content
            result = result AndAlso content.IsEnabled
            Dim checkBoxChild = GetFirstChildOf(Of CheckBox)(content)
            If checkBoxChild IsNot Nothing Then
                result = False
            End If
            Dim radioButtonChild = GetFirstChildOf(Of RadioButton)(content)
            If radioButtonChild IsNot Nothing Then
                result = False
            End If
        End If
        Return result AndAlso Not isReadOnly
    End Function

#End Region

#Region "GetFirstChildOf"

    ''' <summary>
    ''' Search for an element of a certain type in the visual tree.
    ''' </summary>
    ''' <typeparam name="T">The type of element to find.</typeparam>
    ''' <param name="element"></param>
    ''' <returns></returns>
    Private Shared Function FindVisualParent(Of T As UIElement)(element As UIElement) As T
        ' Checks the element itself first and then walks up the visual tree, returning Nothing at
        ' the root or when a parent is not a UIElement.
        Dim parent = element
        While parent IsNot Nothing
            Dim correctlyTyped = TryCast(parent, T)
            If correctlyTyped IsNot Nothing Then
                Return correctlyTyped
            End If

            parent = TryCast(Media.VisualTreeHelper.GetParent(parent), UIElement)
        End While

        Return Nothing
    End Function

    Private Function GetFirstChildOf(Of T As DependencyObject)(ByVal Content As FrameworkElement) As T
        If Content IsNot Nothing Then
            ' Returns the first visual descendant of type T in the order the GetVisualChildren
            ' extension yields them, or Nothing if there is none.
            Dim list = Content.GetVisualChildren(Of T)()
            If list IsNot Nothing Then
                Dim result = list.FirstOrDefault
                Return result
            End If
        End If
        Return Nothing
    End Function

#End Region

#Region "Hanlde"

    Private Sub AddButtonHandlers(ctl As Button)
        If ctl IsNot Nothing Then
            ' Removing before adding keeps a single subscription even when the same control
            ' becomes current many times; removing a handler that is not attached does nothing.
            RemoveHandler ctl.Loaded, AddressOf Button_Loaded
            AddHandler ctl.Loaded, AddressOf Button_Loaded
        End If
    End Sub

    Private Sub AddTextBoxHandlers(ctl As TextBox)
        If ctl IsNot Nothing Then
            RemoveHandler ctl.Loaded, AddressOf TextBox_Loaded
            AddHandler ctl.Loaded, AddressOf TextBox_Loaded
            RemoveHandler ctl.GotFocus, AddressOf TextBox_GotFocus
            AddHandler ctl.GotFocus, AddressOf TextBox_GotFocus
        End If
    End Sub

#End Region

#Region "Do"

    Private Sub SelectCurrentItem()
        ' Keeps the selected row in step with the current cell when a button in it is focused, and
        ' skips the assignment if it already matches.
        If AssociatedObject.SelectedItem Is AssociatedObject.CurrentItem Then
            Exit Sub
        End If
        AssociatedObject.SelectedItem = AssociatedObject.CurrentItem
    End Sub

    ''' <summary>
    ''' Handles only Button and TextBox senders; focus is requested only when the control can take
    ''' it and does not already have it, and any other sender is ignored.
    ''' </summary>
    Private Sub FocusControl(ByVal sender As Object)
        Dim btn = TryCast(sender, Button)
        If btn IsNot Nothing Then
            If btn.IsFocused Then
                Exit Sub
            End If
            If Not btn.Focusable Then
                Exit Sub
            End If
            btn.Focus()
            Exit Sub
        End If
        Dim textbox = TryCast(sender, TextBox)
        If textbox IsNot Nothing Then
            If textbox.IsFocused Then
                Exit Sub
            End If
            If Not textbox.Focusable Then
                Exit Sub
            End If
            textbox.Focus()
            Exit Sub
        End If
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub BeginningEdit(ByVal sender As Object, ByVal e As DataGridBeginningEditEventArgs)
        ' Keeps a cancel already set by earlier handlers and adds one when CanEditCell refuses the
        ' row and column being edited.
        e.Cancel = e.Cancel OrElse Not CanEditCell(e.Row, e.Column)
    End Sub

    Private Sub CellEditEnding(ByVal sender As Object, ByVal e As DataGridCellEditEndingEventArgs)
        ' Trace: a Commit arrives with CommitCell False, so the flag is set and CommitEdit is
        ' called, which raises CellEditEnding again; that nested call sees CommitCell True, takes
        ' the Else branch and clears the flag, so the commit runs once and the flag ends False. A
        ' Cancel action or an already cancelled event also just clears the flag.
        If Not Me.CommitCell AndAlso Not e.Cancel AndAlso e.EditAction = DataGridEditAction.Commit Then
            Me.CommitCell = True
            Me.AssociatedObject.CommitEdit(DataGridEditingUnit.Cell, True)
        Else
            Me.CommitCell = False
        End If
    End Sub

    Private Sub RowEditEnding(ByVal sender As Object, ByVal e As DataGridRowEditEndingEventArgs)
        ' Same re-entry guard as CellEditEnding at row level: CommitRow makes the nested
        ' RowEditEnding raised by CommitEdit only reset the flag.
        If Not Me.CommitRow AndAlso Not e.Cancel AndAlso e.EditAction = DataGridEditAction.Commit Then
            Me.CommitRow = True
            Me.AssociatedObject.CommitEdit(DataGridEditingUnit.Row, True)
        Else
            Me.CommitRow = False
        End If
    End Sub

    Private Sub PreparingCellForEdit(sender As Object, e As DataGridPreparingCellForEditEventArgs)
        ' When the editing element is itself a TextBox it is hooked directly; otherwise, as with a
        ' template, every TextBox inside it is hooked.
        Dim textBox = TryCast(e.EditingElement, TextBox)
        If textBox IsNot Nothing Then
            Me.AddTextBoxHandlers(textBox)
            Exit Sub
        End If
        If e.EditingElement IsNot Nothing Then
            Dim TextBoxes = e.EditingElement.GetVisualChildren(Of TextBox)()
            For Each Item In TextBoxes
                Me.AddTextBoxHandlers(Item)
            Next
        End If
    End Sub

    Private Sub Button_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        FocusControl(sender)
    End Sub

    Private Sub TextBox_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        FocusControl(sender)
    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim textBox = TryCast(sender, TextBox)
        ' Selecting all on focus lets typing replace the old value; marking the event handled
        ' means handlers that ignore handled events do not act on it again.
        If textBox IsNot Nothing AndAlso Not e.Handled Then
            textBox.SelectAll()
            e.Handled = True
        End If
    End Sub

    Private Sub CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' A current column and a current item are both needed to find the cell's content;
        ' otherwise nothing happens.
        If AssociatedObject.CurrentColumn IsNot Nothing AndAlso AssociatedObject.CurrentItem IsNot Nothing Then
            Dim content = AssociatedObject.CurrentColumn.GetCellContent(AssociatedObject.CurrentItem)
            If content IsNot Nothing Then
                Dim btn = Me.GetFirstChildOf(Of Button)(content)
                ' A cell containing a button gets its row selected and the button focused instead
                ' of entering edit mode, and the Loaded hook focuses the button again whenever it
                ' raises Loaded.
                If btn IsNot Nothing Then
                    SelectCurrentItem()
                    FocusControl(btn)
                    AddButtonHandlers(btn)
                    Exit Sub
                End If
                ' BeginEdit raises BeginningEdit, so cells that CanEditCell refuses stay out of
                ' edit mode.
                AssociatedObject.BeginEdit()
            End If
        End If
    End Sub

#End Region

End Class
