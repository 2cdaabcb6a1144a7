' A WPF DataGrid that hands paging and sorting to an external controller object instead of working
' on its own items. The controller's page number, page count and page previews are copied into
' dependency properties that a template can bind to. User navigation from the slider or the page
' commands flows back to the controller through SliderValue, and while the slider is being dragged
' the push is held until release. Column header clicks become a single ascending or descending
' sort on the controller, and the chosen direction is put back on the column whenever the items
' change.
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel
Imports System.Linq

Public Class CachedPagingDataGrid
    Inherits DataGrid

    Private Const DefaultPageSize As Integer = 20

    Sub New()
        ' A Nothing value means no sort was requested, so OnItemsChanged leaves the column arrows
        ' alone until the first header click.
        SortedColumn = Nothing
    End Sub

    ''' <summary>
    ''' This is the last sort sent through OnSorting. OnItemsChanged reads it to restore the header
    ''' arrow, because OnSorting calls ClearSort on the controller once the sort request is done.
    ''' </summary>
    Private Property SortedColumn As SortDescription?

    Public Property Controller As CachedPagingDataGridController
        Get
            Return CType(GetValue(ControllerProperty), CachedPagingDataGridController)
        End Get
        Set(ByVal aValue As CachedPagingDataGridController)
            SetValue(ControllerProperty, aValue)
        End Set
    End Property
    ''' <summary>
    ''' The change callback does the event wiring, so assigning the controller through code or a
    ''' binding is enough to connect the grid.
    ''' </summary>
    Private Shared ReadOnly ControllerProperty As DependencyProperty = DependencyProperty.Register("Controller", GetType(CachedPagingDataGridController), GetType(CachedPagingDataGrid), New PropertyMetadata(Nothing, AddressOf ControllerChangedCallback))
    Private Shared Sub ControllerChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, CachedPagingDataGrid).OnControllerChanged(DirectCast(e.OldValue, CachedPagingDataGridController), DirectCast(e.NewValue, CachedPagingDataGridController))
    End Sub
    ''' <summary>
    ''' The old controller is detached first so that it stops driving this grid. Current values are
    ''' copied from the new controller because its events only report later changes. Visibility is
    ''' also set directly, so it is correct even when PageCount keeps its value and its callback
    ''' does not run.
    ''' </summary>
    Protected Overridable Sub OnControllerChanged(ByVal oldValue As CachedPagingDataGridController, ByVal newValue As CachedPagingDataGridController)
        If oldValue IsNot Nothing Then
            RemoveHandler oldValue.PageNumberChanged, AddressOf OnPageNumberChanged
            RemoveHandler oldValue.PageCountChanged, AddressOf OnPageCountChanged
            RemoveHandler oldValue.PagePreviewsChanged, AddressOf OnPagePreviewsChanged
        End If

        If newValue IsNot Nothing Then
            AddHandler newValue.PageNumberChanged, AddressOf OnPageNumberChanged
            AddHandler newValue.PageCountChanged, AddressOf OnPageCountChanged
            AddHandler newValue.PagePreviewsChanged, AddressOf OnPagePreviewsChanged
            Me.PageNumber = newValue.PageNumber
            Me.PageCount = newValue.PageCount
            Me.PagingControlsVisible = (newValue.PageCount > 1)
        End If
    End Sub
    ''' <summary>
    ''' This handler for the controller event is separate from the two-argument dependency property
    ''' override of the same name. Setting PageNumber here goes on to move the slider.
    ''' </summary>
    Private Sub OnPageNumberChanged(ByVal newPageNumber As Integer)
        If Not (Me.PageNumber = newPageNumber) Then
            Me.PageNumber = newPageNumber
        End If
    End Sub
    ''' <summary>
    ''' For example, a new count of 5 shows the paging controls and a count of 1 hides them.
    ''' </summary>
    Private Sub OnPageCountChanged(ByVal newPageCount As Integer)
        If newPageCount <> Me.PageCount Then
            Me.PageCount = newPageCount
            Me.PagingControlsVisible = (newPageCount > 1)
        End If
    End Sub
    ''' <summary>
    ''' The cast requires the controller to pass an actual Dictionary. Any other IDictionary
    ''' implementation throws InvalidCastException here.
    ''' </summary>
    Private Sub OnPagePreviewsChanged(ByVal previews As IDictionary(Of Integer, String))
        Me.AutoToolTipIndex = CType(previews, Dictionary(Of Integer, String))
    End Sub

    Public Property SliderValue As Integer
        Get
            Return CType(GetValue(SliderValueProperty), Integer)
        End Get
        Set(ByVal aValue As Integer)
            SetValue(SliderValueProperty, aValue)
        End Set
    End Property
    ''' <summary>
    ''' The default of 1 matches the PageNumber default, so creating the grid pushes no page to the
    ''' controller.
    ''' </summary>
    Private Shared ReadOnly SliderValueProperty As DependencyProperty = DependencyProperty.Register("SliderValue", GetType(Integer), GetType(CachedPagingDataGrid), New PropertyMetadata(1, AddressOf SliderValueChangedCallback))
    Private Shared Sub SliderValueChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, CachedPagingDataGrid).OnSliderValueChanged(CType(e.OldValue, Integer), CType(e.NewValue, Integer))
    End Sub
    ''' <summary>
    ''' Nothing is pushed while the thumb is dragged, so the pages passed over are never requested.
    ''' The inequality check stops an echo when the value came from the controller through
    ''' PageNumber and the controller already holds it.
    ''' </summary>
    Protected Overridable Sub OnSliderValueChanged(ByVal oldValue As Integer, ByVal newValue As Integer)
        If Me.Controller IsNot Nothing AndAlso Not SliderIsDragging AndAlso Me.SliderValue <> Controller.PageNumber Then Me.Controller.PageNumber = Me.SliderValue
    End Sub

    Public Property SliderIsDragging As Boolean
        Get
            Return CType(GetValue(SliderIsDraggingProperty), Boolean)
        End Get
        Set(ByVal aValue As Boolean)
            SetValue(SliderIsDraggingProperty, aValue)
        End Set
    End Property
    Private Shared ReadOnly SliderIsDraggingProperty As DependencyProperty = DependencyProperty.Register("SliderIsDragging", GetType(Boolean), GetType(CachedPagingDataGrid), New PropertyMetadata(False, AddressOf SliderIsDraggingChangedCallback))
    Private Shared Sub SliderIsDraggingChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, CachedPagingDataGrid).OnSliderIsDraggingChanged(CType(e.OldValue, Boolean), CType(e.NewValue, Boolean))
    End Sub
    ''' <summary>
    ''' The final slider value is pushed when dragging ends. For example, dragging from 2 to 7
    ''' requests only page 7, which pairs with the skip in OnSliderValueChanged.
    ''' </summary>
    Protected Overridable Sub OnSliderIsDraggingChanged(ByVal oldValue As Boolean, ByVal newValue As Boolean)
        If Not newValue AndAlso Me.Controller IsNot Nothing AndAlso (Me.Controller.PageNumber <> Me.SliderValue) Then Me.Controller.PageNumber = Me.SliderValue
    End Sub

    Public Property PageCount As Integer
        Get
            Return CType(GetValue(PageCountProperty), Integer)
        End Get
        Private Set(ByVal aValue As Integer)
            SetValue(PageCountPropertyKey, aValue)
        End Set
    End Property
    ''' <summary>
    ''' Only this class can write the value, through the key. The default of 1 keeps the paging
    ''' controls hidden.
    ''' </summary>
    Private Shared ReadOnly PageCountPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("PageCount", GetType(Integer), GetType(CachedPagingDataGrid), New PropertyMetadata(1, AddressOf PageCountChangedCallback))
    Private Shared ReadOnly PageCountProperty As DependencyProperty = PageCountPropertyKey.DependencyProperty
    Private Shared Sub PageCountChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, CachedPagingDataGrid).OnPageCountChanged(CType(e.OldValue, Integer), CType(e.NewValue, Integer))
    End Sub
    ''' <summary>
    ''' This keeps visibility in step with every PageCount change: more than one page shows the
    ''' controls.
    ''' </summary>
    Protected Overridable Sub OnPageCountChanged(ByVal oldValue As Integer, ByVal newValue As Integer)
        Me.PagingControlsVisible = (newValue > 1)
    End Sub

    Public Property PagingControlsVisible As Boolean
        Get
            Return CType(GetValue(PagingControlsVisibleProperty), Boolean)
        End Get
        Private Set(ByVal aValue As Boolean)
            SetValue(PagingControlsVisiblePropertyKey, aValue)
        End Set
    End Property
    Private Shared ReadOnly PagingControlsVisiblePropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("PagingControlsVisible", GetType(Boolean), GetType(CachedPagingDataGrid), New PropertyMetadata(False, AddressOf PagingControlsVisibleChangedCallback))
    Private Shared ReadOnly PagingControlsVisibleProperty As DependencyProperty = PagingControlsVisiblePropertyKey.DependencyProperty
    Private Shared Sub PagingControlsVisibleChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, CachedPagingDataGrid).OnPagingControlsVisibleChanged(CType(e.OldValue, Boolean), CType(e.NewValue, Boolean))
    End Sub
    ''' <summary>
    ''' This is an empty hook that derived classes can override.
    ''' </summary>
    Protected Overridable Sub OnPagingControlsVisibleChanged(ByVal oldValue As Boolean, ByVal newValue As Boolean)
    End Sub

    Public Property PageNumber As Integer
        Get
            Return CType(GetValue(PageNumberProperty), Integer)
        End Get
        Set(ByVal aValue As Integer)
            SetValue(PageNumberProperty, aValue)
        End Set
    End Property
    ''' <summary>
    ''' A caller that sets PageNumber only moves the slider. The slider then sends the page to the
    ''' controller when the two differ.
    ''' </summary>
    Private Shared ReadOnly PageNumberProperty As DependencyProperty = DependencyProperty.Register("PageNumber", GetType(Integer), GetType(CachedPagingDataGrid), New PropertyMetadata(1, AddressOf PageNumberChangedCallback))
    Private Shared Sub PageNumberChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, CachedPagingDataGrid).OnPageNumberChanged(CType(e.OldValue, Integer), CType(e.NewValue, Integer))
    End Sub
    ''' <summary>
    ''' For example, setting PageNumber to 3 sets SliderValue to 3, which sets Controller.PageNumber
    ''' to 3 unless the slider is being dragged.
    ''' </summary>
    Protected Overridable Sub OnPageNumberChanged(ByVal oldValue As Integer, ByVal newValue As Integer)
        If Me.SliderValue <> newValue Then Me.SliderValue = newValue
    End Sub

    Public Property AutoToolTipIndex As Dictionary(Of Integer, String)
        Get
            Return CType(GetValue(AutoToolTipIndexProperty), Dictionary(Of Integer, String))
        End Get
        Set(ByVal aValue As Dictionary(Of Integer, String))
            SetValue(AutoToolTipIndexPropertyKey, aValue)
        End Set
    End Property
    ''' <summary>
    ''' Maps a page number to preview text and is replaced as a whole on each PagePreviewsChanged
    ''' event. It has no change callback.
    ''' </summary>
    Private Shared ReadOnly AutoToolTipIndexPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("AutoToolTipIndex", GetType(Dictionary(Of Integer, String)), GetType(CachedPagingDataGrid), New UIPropertyMetadata(Nothing))
    Private Shared ReadOnly AutoToolTipIndexProperty As DependencyProperty = AutoToolTipIndexPropertyKey.DependencyProperty


    ''' <summary>
    ''' Each get creates a new RelayCommand. Every page command only changes SliderValue, so button
    ''' navigation takes the same path to the controller as the slider.
    ''' </summary>
    Public ReadOnly Property FirstPageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnFirstPage)
        End Get
    End Property
    Private Sub OnFirstPage(ByVal o As Object)
        If Me.SliderValue <> 1 Then Me.SliderValue = 1
    End Sub


    Public ReadOnly Property PreviousPageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPreviousPage)
        End Get
    End Property
    Private Sub OnPreviousPage(ByVal o As Object)
        ' Page 1 is the lower bound, so on the first page this does nothing.
        If Me.SliderValue > 1 Then Me.SliderValue -= 1
    End Sub


    Public ReadOnly Property NextPageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnNextPage)
        End Get
    End Property
    Private Sub OnNextPage(ByVal o As Object)
        ' The upper bound is the controller's PageCount. On page 5 of 5, or with no controller,
        ' the value stays as it is.
        If Me.Controller IsNot Nothing AndAlso Me.SliderValue < Me.Controller.PageCount Then Me.SliderValue += 1
    End Sub

    Public ReadOnly Property LastPageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnLastPage)
        End Get
    End Property
    Private Sub OnLastPage(ByVal o As Object)
        ' With no controller nothing happens, because the last page is unknown.
        If Me.Controller IsNot Nothing AndAlso Me.SliderValue <> Me.Controller.PageCount Then Me.SliderValue = Me.Controller.PageCount
    End Sub


    ''' <summary>
    ''' Reapplies the remembered direction to the column whose SortMemberPath matches.
    ''' SingleOrDefault throws InvalidOperationException if two columns share that path.
    ''' </summary>
    Protected Overrides Sub OnItemsChanged(ByVal e As NotifyCollectionChangedEventArgs)
        MyBase.OnItemsChanged(e)
        If SortedColumn IsNot Nothing Then
            Dim column As DataGridColumn = Columns.Where(Function(_Col) _Col.SortMemberPath = Me.SortedColumn.Value.PropertyName).SingleOrDefault()
            If column IsNot Nothing Then
                column.SortDirection = Me.SortedColumn.Value.Direction
            End If
        End If
    End Sub
    ''' <summary>
    ''' With a controller, each click toggles the sort: no direction or descending becomes
    ''' ascending, and ascending becomes descending. The sequence is Ascending, Descending,
    ''' Ascending, so the column never returns to unsorted. Each click replaces any earlier sort and
    ''' returns to page 1. IsSorting is True while the controller receives the calls. Without a
    ''' controller the base DataGrid sorts its own items.
    ''' </summary>
    Protected Overrides Sub OnSorting(ByVal e As DataGridSortingEventArgs)

        If Controller IsNot Nothing Then
            Controller.IsSorting = True
            ' Marking the event handled and skipping MyBase keeps the DataGrid from sorting the
            ' single page it currently shows.
            e.Handled = True
            If e.Column.SortDirection Is Nothing OrElse e.Column.SortDirection = ListSortDirection.Descending Then
                SortedColumn = New SortDescription(e.Column.SortMemberPath, ListSortDirection.Ascending)
                Controller.ClearSort()
                Controller.AddSort(e.Column.SortMemberPath, ListSortDirection.Ascending)
                Controller.PageNumber = 1
            Else
                SortedColumn = New SortDescription(e.Column.SortMemberPath, ListSortDirection.Descending)
                Controller.ClearSort()
                Controller.AddSort(e.Column.SortMemberPath, ListSortDirection.Descending)
                Controller.PageNumber = 1
            End If
            Controller.IsSorting = False
            Controller.ClearSort()
        Else
            MyBase.OnSorting(e)
        End If
    End Sub
End Class
