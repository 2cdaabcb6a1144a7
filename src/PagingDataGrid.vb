Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports Tormevo.Clinic.ViewModel


''' ---------------------------------------------------------------------------------
''' <summary>
''' A Datagrid that is paged.  Will work independently under most circumstances but
''' can be used with a controlling class in order to make consent by a third party.
''' In the Independant case, this control should just let the Microsoft implementation
''' handle everything.  In the Controller case it will enforce these rules:
''' 
''' A) This datagrid will apply the "SortDescription[0]" to the datagrid at any time
''' the tool gets an ItemsChanged message. 
''' 
''' </summary>
''' <remarks></remarks>
''' ---------------------------------------------------------------------------------
Public Class PagingDataGrid
    Inherits DataGrid

#Region "Private Members"
    Private Const DefaultPageSize As Integer = 20
    Private Const DefaultPageCacheDelta As Integer = 1
#End Region


#Region "Public Properties"

    ' A saved Sort Description that the Datagrid will track even though it may not actually
    ' apply the sort until a Controller has been attached
    Private Property SortedColumn As SortDescription? = Nothing

    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Optional Controller which will keep the current state of the DataGrid in sync 
    ''' with the current state of the owning view model of the page that the control is
    ''' being used upon.  This includes both PageCount, PageNumber, and SortingDescriptions.
    ''' </summary>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Private Shared ReadOnly ControllerProperty As DependencyProperty =
        DependencyProperty.Register(
            "Controller",
            GetType(PagingDataGridController),
            GetType(PagingDataGrid),
            New PropertyMetadata(Nothing, AddressOf ControllerChangedCallback)
            )
    ''' <summary>
    ''' Setting a controller switches the grid into controlled mode: sorting goes to the
    ''' controller and page state follows its events. With no controller the grid behaves as a
    ''' stock DataGrid.
    ''' </summary>
    Public Property Controller() As PagingDataGridController
        Get
            Return GetValue(ControllerProperty)
        End Get
        Set(ByVal value As PagingDataGridController)
            SetValue(ControllerProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Static callback forwards to the instance so subclasses can override OnControllerChanged.
    ''' </summary>
    Private Shared Sub ControllerChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, PagingDataGrid).OnControllerChanged(DirectCast(e.OldValue, PagingDataGridController), DirectCast(e.NewValue, PagingDataGridController))
    End Sub
    Protected Overridable Sub OnControllerChanged(ByVal oldValue As PagingDataGridController, ByVal newValue As PagingDataGridController)
        ' Detach from the old controller first so a replaced controller no longer drives this
        ' grid.
        If oldValue IsNot Nothing Then
            RemoveHandler oldValue.PageNumberChanged, AddressOf OnPageNumberChanged
            RemoveHandler oldValue.PageCountChanged, AddressOf OnPageCountChanged
            RemoveHandler oldValue.PagePreviewsChanged, AddressOf OnPagePreviewsChanged
        End If

        If newValue IsNot Nothing Then
            AddHandler newValue.PageNumberChanged, AddressOf OnPageNumberChanged
            AddHandler newValue.PageCountChanged, AddressOf OnPageCountChanged
            AddHandler newValue.PagePreviewsChanged, AddressOf OnPagePreviewsChanged

            ' Copy the current state at attach time, because the events only report later
            ' changes. Setting PageNumber here also moves the slider through the PageNumber
            ' callback.
            PageNumber = newValue.PageNumber
            PageCount = newValue.PageCount
            PagingControlsVisible = newValue.PageCount > 1
            AutoToolTipIndex = newValue.AutoToolTipDictionary

        End If
    End Sub
    ''' <summary>
    ''' The one-argument handlers serve controller events; the two-argument overloads are
    ''' property callbacks. The inequality check ends the loop PageNumber to SliderValue to
    ''' Controller.PageNumber and back to this event.
    ''' </summary>
    Private Sub OnPageNumberChanged(ByVal newPageNumber As Integer)
        If Me.PageNumber <> newPageNumber Then Me.PageNumber = newPageNumber
    End Sub
    ''' <summary>
    ''' PageCount has a private setter, so the controller is the only outside source of page
    ''' counts.
    ''' </summary>
    Private Sub OnPageCountChanged(ByVal newPageCount As Integer)
        If newPageCount <> Me.PageCount Then
            Me.PageCount = newPageCount
            Me.PagingControlsVisible = (newPageCount > 1)
        End If

    End Sub
    ''' <summary>
    ''' Replaces the whole preview set; previews are read, not merged.
    ''' </summary>
    Private Sub OnPagePreviewsChanged(ByVal previews As IDictionary(Of Integer, String))
        Me.AutoToolTipIndex = previews

    End Sub


    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Value used by the slider, PageNumber and SliderValue will be synchronized using
    ''' the ValueChangedCallback event.
    ''' </summary>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Private Shared ReadOnly SliderValueProperty As DependencyProperty =
        DependencyProperty.Register(
            "SliderValue",
            GetType(Integer),
            GetType(PagingDataGrid),
            New PropertyMetadata(1, AddressOf SliderValueChangedCallback)
            )
    Public Property SliderValue() As Integer
        Get
            Return GetValue(SliderValueProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(SliderValueProperty, value)
        End Set
    End Property
    Private Shared Sub SliderValueChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, PagingDataGrid).OnSliderValueChanged(e.OldValue, e.NewValue)
    End Sub
    ''' <summary>
    ''' While the thumb is dragging, value changes stay local. The controller only hears the
    ''' final page, which OnSliderIsDraggingChanged sends. Without a controller the slider just
    ''' moves.
    ''' </summary>
    Protected Overridable Sub OnSliderValueChanged(ByVal oldValue As Integer, ByVal newValue As Integer)
        If Me.Controller IsNot Nothing AndAlso Me.SliderIsDragging = False AndAlso Me.SliderValue <> Me.Controller.PageNumber Then
            Me.Controller.PageNumber = Me.SliderValue
        End If
    End Sub

    Private Shared ReadOnly SliderIsDraggingProperty As DependencyProperty =
        DependencyProperty.Register(
            "SliderIsDragging",
            GetType(Boolean),
            GetType(PagingDataGrid),
            New PropertyMetadata(False, AddressOf SliderIsDraggingChangedCallback)
            )
    Public Property SliderIsDragging() As Boolean
        Get
            Return GetValue(SliderIsDraggingProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(SliderIsDraggingProperty, value)
        End Set
    End Property
    Private Shared Sub SliderIsDraggingChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, PagingDataGrid).OnSliderIsDraggingChanged(e.OldValue, e.NewValue)
    End Sub
    ''' <summary>
    ''' Acts only when a drag ends (newValue False), so a drag across pages 2 to 7 sends only
    ''' page 7 to the controller.
    ''' </summary>
    Protected Overridable Sub OnSliderIsDraggingChanged(ByVal oldValue As Boolean, ByVal newValue As Boolean)
        If newValue = False AndAlso Me.Controller IsNot Nothing AndAlso Me.Controller.PageNumber <> Me.SliderValue Then
            Me.Controller.PageNumber = Me.SliderValue
        End If
    End Sub


    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Used by the paging control.  Determines the number of Pages that we have to 
    ''' display based upon the items in the dataGrid.ItemsSource property
    ''' </summary>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Private Shared ReadOnly PageCountPropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly(
            "PageCount",
            GetType(Integer),
            GetType(PagingDataGrid),
            New PropertyMetadata(1, AddressOf PageCountChangedCallback)
            )
    Private Shared ReadOnly PageCountProperty As DependencyProperty = PageCountPropertyKey.DependencyProperty
    Public Property PageCount As Integer
        Get
            Return GetValue(PageCountProperty)
        End Get
        Private Set(ByVal value As Integer)
            SetValue(PageCountPropertyKey, value)
        End Set
    End Property
    Private Shared Sub PageCountChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, PagingDataGrid).OnPageCountChanged(e.OldValue, e.NewValue)
    End Sub
    ''' <summary>
    ''' Paging controls appear only for two or more pages; a count of 0 or 1 hides them.
    ''' </summary>
    Protected Overridable Sub OnPageCountChanged(ByVal oldValue As Integer, ByVal newValue As Integer)
        Me.PagingControlsVisible = (newValue > 1)
    End Sub


    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Determines if the paging control should be displayed or not.  Inversely equal 
    ''' to (PageCount == 1)
    ''' </summary>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Private Shared ReadOnly PagingControlsVisiblePropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly(
            "PagingControlsVisible",
            GetType(Boolean),
            GetType(PagingDataGrid),
            New PropertyMetadata(False, AddressOf PagingControlsVisibleChangedCallback)
            )
    Private Shared ReadOnly PagingControlsVisibleProperty As DependencyProperty = PagingControlsVisiblePropertyKey.DependencyProperty
    Public Property PagingControlsVisible As Boolean
        Get
            Return GetValue(PagingControlsVisibleProperty)
        End Get
        Private Set(ByVal value As Boolean)
            SetValue(PagingControlsVisiblePropertyKey, value)
        End Set
    End Property
    Private Shared Sub PagingControlsVisibleChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, PagingDataGrid).OnPagingControlsVisibleChanged(e.OldValue, e.NewValue)
    End Sub
    Protected Overridable Sub OnPagingControlsVisibleChanged(ByVal oldValue As Boolean, ByVal newValue As Boolean)
    End Sub

    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Current intex for the displayed page within the datagrid
    ''' </summary>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Private Shared ReadOnly PageNumberProperty As DependencyProperty =
        DependencyProperty.Register(
            "PageNumber",
            GetType(Integer),
            GetType(PagingDataGrid),
            New PropertyMetadata(1, AddressOf PageNumberChangedCallback)
            )
    Public Property PageNumber() As Integer
        Get
            Return GetValue(PageNumberProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(PageNumberProperty, value)
        End Set
    End Property
    Private Shared Sub PageNumberChangedCallback(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(sender, PagingDataGrid).OnPageNumberChanged(e.OldValue, e.NewValue)
    End Sub
    ''' <summary>
    ''' Keeps the slider in step with PageNumber. Setting SliderValue then reaches the
    ''' controller through OnSliderValueChanged, unless a drag is in progress.
    ''' </summary>
    Protected Overridable Sub OnPageNumberChanged(ByVal oldValue As Integer, ByVal newValue As Integer)
        If Me.SliderValue <> newValue Then Me.SliderValue = newValue
    End Sub

    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Current index for if an autotooltip dictionary has been used to determine what
    ''' text to display on a paging slider.
    ''' </summary>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Private Shared ReadOnly AutoToolTipIndexPropertyKey As DependencyPropertyKey =
    DependencyProperty.RegisterReadOnly("AutoToolTipIndex", GetType(Dictionary(Of Integer, String)), GetType(PagingDataGrid), New UIPropertyMetadata(Nothing))
    Private Shared ReadOnly AutoToolTipIndexProperty As DependencyProperty = AutoToolTipIndexPropertyKey.DependencyProperty
    ''' <summary>
    ''' Page preview text keyed by page index, filled from the controller on attach and on each
    ''' PagePreviewsChanged.
    ''' </summary>
    Public Property AutoToolTipIndex() As Dictionary(Of Integer, String)
        Get
            Return GetValue(AutoToolTipIndexProperty)
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            SetValue(AutoToolTipIndexPropertyKey, value)
        End Set
    End Property

    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Command used by the paging control slider control to jump to the First Page in
    ''' the current datagrid data set.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Public ReadOnly Property FirstPageCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnFirstPage)
        End Get
    End Property
    ''' <summary>
    ''' First and Previous work without a controller. Next and Last need one for the page count
    ''' and do nothing when it is absent.
    ''' </summary>
    Private Sub OnFirstPage(ByVal o As Object)
        If SliderValue <> 1 Then SliderValue = 1
    End Sub

    Public ReadOnly Property PreviousPageCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnPreviousPage)
        End Get
    End Property
    ''' <summary>
    ''' Stops at page 1, so the slider never goes below the first page.
    ''' </summary>
    Private Sub OnPreviousPage(ByVal o As Object)
        If SliderValue > 1 Then SliderValue -= 1
    End Sub

    Public ReadOnly Property NextPageCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnNextPage)
        End Get
    End Property
    ''' <summary>
    ''' The upper bound is the controller's PageCount, not this grid's own copy.
    ''' </summary>
    Private Sub OnNextPage(ByVal o As Object)
        If Me.Controller IsNot Nothing Then
            If SliderValue < Me.Controller.PageCount Then SliderValue += 1
        End If

    End Sub

    Public ReadOnly Property LastPageCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnLastPage)
        End Get
    End Property
    Private Sub OnLastPage(ByVal o As Object)
        If Me.Controller IsNot Nothing Then
            If SliderValue <> Me.Controller.PageCount Then SliderValue = Me.Controller.PageCount
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Only the arrow on the column header is restored; the item order itself comes from the
    ''' controller. SortMemberPath must be unique among columns, since SingleOrDefault throws
    ''' when two match. If no column matches, the headers stay unchanged.
    ''' </summary>
    Protected Overrides Sub OnItemsChanged(e As Collections.Specialized.NotifyCollectionChangedEventArgs)
        MyBase.OnItemsChanged(e)

        If SortedColumn.HasValue Then
            ' If the user of the Data Grid sorted a column before initiaulization of the Relay Controller, save that sort
            ' order and apply if to any columbn in the re-initiaized Paging Datagrid
            Dim _Column As DataGridColumn = Columns.Where(Function(_Col) _Col.SortMemberPath = SortedColumn.Value.PropertyName).SingleOrDefault

            If _Column IsNot Nothing Then
                For Each _Other As DataGridColumn In Columns
                    If _Other IsNot _Column Then _Other.SortDirection = Nothing
                Next
                _Column.SortDirection = SortedColumn.Value.Direction
            End If

        End If

    End Sub

    ''' <summary>
    ''' With a controller, clicks cycle unsorted or descending to ascending, and ascending to
    ''' descending. The base DataGrid sort is suppressed so rows stay in controller order. The
    ''' header arrow is set later in OnItemsChanged, once new items arrive.
    ''' </summary>
    Protected Overrides Sub OnSorting(e As DataGridSortingEventArgs)
        If Controller IsNot Nothing Then
            ' If we have been overridden by our elder, take control.
            e.Handled = True
            ' ClearSort before AddSort keeps a single sort column. PageNumber returns to 1
            ' because the old page index has no meaning under a new order.
            If Not e.Column.SortDirection.HasValue OrElse e.Column.SortDirection.Value = ListSortDirection.Descending Then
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
        Else
            ' Independent mode: the stock DataGrid sorts the items in its view.
            MyBase.OnSorting(e)
        End If
    End Sub


End Class
