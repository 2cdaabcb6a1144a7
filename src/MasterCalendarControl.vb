' Templated calendar host that pairs a mini month view and a side panel of expandable items with a
' summary data source. OnApplyTemplate pulls the MiniMonth and SidePanel parts out of the template
' and moves the SidePanelItems collection into the panel. Assigning SummaryDayData moves the
' change subscriptions onto the new summary and rebuilds the inherited NodeList from it. The
' rebuild keeps which nodes were shown and selects a top node when none is selected. Overridable
' hooks let subclasses react to time slot activation, search panel swaps and summary item changes.
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Model
Imports System.Windows
Imports System.ComponentModel
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Microsoft.Practices.Composite.Regions
Imports Microsoft.Practices.Composite.Presentation.Regions
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Logging
Imports Microsoft.Practices.Composite.Modularity
Imports System.Windows.Controls.Primitives
Imports Tormevo.Framework
Imports System.Windows.Input
Imports System.Collections.Specialized
Imports System.ServiceModel


<TemplatePart(Name:="MiniMonth", Type:=GetType(MiniMonthControl))>
<TemplatePart(Name:="SidePanel", Type:=GetType(MultiExpandPanel))>
Public Class MasterCalendarControl
    Inherits CalendarHostControl


#Region "Commands"
    ''' <summary>
    ''' Each read creates a fresh RelayCommand that forwards its parameter to
    ''' OnDayControlTimeSlotActivated, so a subclass override receives the activated slot.
    ''' </summary>
    Public ReadOnly Property DayControlTimeSlotChangedCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDayControlTimeSlotActivated)
        End Get
    End Property

    ''' <summary>
    ''' Empty hook; subclasses override it to handle the slot object passed in by the command.
    ''' </summary>
    Protected Overridable Sub OnDayControlTimeSlotActivated(EventSlot As Object)
    End Sub
#End Region
#Region "Methods"

    ''' <summary>
    ''' Also rebuilt on every read, routing the command parameter to OnNodeSelectionChanged.
    ''' </summary>
    Public ReadOnly Property UpdateSelectedNodesCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnNodeSelectionChanged)
        End Get
    End Property


    Private Sub OnNodeSelectionChanged(e As Object)
        Dim csNodes As IList(Of IEnumerable(Of ICalendarDay)) = New List(Of IEnumerable(Of ICalendarDay))
    End Sub

#End Region

    Private m_SelectedAvailableEventsUpdating As Boolean = False
    Private m_SelectedEventsUpdating As Boolean = False


    ''' <summary>
    ''' MiniMonth holds a placeholder until OnApplyTemplate replaces it with the template part.
    ''' SetCurrentValue gives this instance its own items collection in place of the metadata
    ''' default while leaving any binding or style on the property in effect.
    ''' </summary>
    Public Sub New()
        Me.MiniMonth = New MiniMonthControl
        SetCurrentValue(SidePanelItemsProperty, New ThreadSafeObservableCollection(Of MultiExpandPanelItem))
    End Sub

#Region "Public Control References"

    Public Property MiniMonth As MiniMonthControl

    Public Property SidePanel As MultiExpandPanel

#End Region

#Region " Search Panel Properties"

    Public Property SearchPanel As FrameworkElement
        Get
            Return GetValue(SearchPanelProperty)
        End Get
        Set(value As FrameworkElement)
            SetValue(SearchPanelProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The change callback forwards to the instance method OnSearchPanelChanged, which is an empty
    ''' overridable hook.
    ''' </summary>
    Public Shared ReadOnly SearchPanelProperty As DependencyProperty = DependencyProperty.Register(
       "SearchPanel",
        GetType(FrameworkElement),
        GetType(MasterCalendarControl),
        New FrameworkPropertyMetadata((Nothing),
                                                     New PropertyChangedCallback(AddressOf OnSearchPanelChanged)))

    Public Property SearchPanelHeader As Object
        Get
            Return GetValue(SearchPanelHeaderProperty)
        End Get
        Set(value As Object)
            SetValue(SearchPanelHeaderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SearchPanelHeaderProperty As DependencyProperty = DependencyProperty.Register(
       "SearchPanelHeader",
            GetType(Object),
        GetType(MasterCalendarControl),
        New PropertyMetadata(Nothing))

    ''' <summary>
    ''' A shared callback cannot reach instance members, so it casts the sender back to the control
    ''' and calls the instance overload.
    ''' </summary>
    Private Shared Sub OnSearchPanelChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, MasterCalendarControl).OnSearchPanelChanged(e)
    End Sub

    Public Property IsSearchPanelVisible As Boolean
        Get
            Return GetValue(IsSearchPanelVisibleProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsSearchPanelVisibleProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Both search panel flags default to True and have no change callback.
    ''' </summary>
    Public Shared ReadOnly IsSearchPanelVisibleProperty As DependencyProperty = DependencyProperty.Register(
       "IsSearchPanelVisible",
       GetType(Boolean),
        GetType(MasterCalendarControl),
        New FrameworkPropertyMetadata(True))
    Public Property IsSearchPanelExpanded As Boolean
        Get
            Return GetValue(IsSearchPanelExpandedProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsSearchPanelExpandedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsSearchPanelExpandedProperty As DependencyProperty = DependencyProperty.Register(
       "IsSearchPanelExpanded",
       GetType(Boolean),
        GetType(MasterCalendarControl),
        New FrameworkPropertyMetadata(True))

#End Region
#Region " Side Panel Items Property"


    Public Property SidePanelItems As ThreadSafeObservableCollection(Of MultiExpandPanelItem)
        Get
            Return GetValue(SidePanelItemsProperty)
        End Get
        Set(value As ThreadSafeObservableCollection(Of MultiExpandPanelItem))
            SetValue(SidePanelItemsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default collection is created once, at registration; each control replaces it with its
    ''' own list in New, so no two controls share their items.
    ''' </summary>
    Public Shared ReadOnly SidePanelItemsProperty As DependencyProperty = DependencyProperty.Register(
       "SidePanelItems",
        GetType(ThreadSafeObservableCollection(Of MultiExpandPanelItem)),
        GetType(MasterCalendarControl),
        New PropertyMetadata(New ThreadSafeObservableCollection(Of MultiExpandPanelItem)))

#End Region

#Region "SummaryDayData Property"


    Public Property SummaryDayData As SummaryDaySummary
        Get
            Return GetValue(SummaryDayDataProperty)
        End Get
        Set(value As SummaryDaySummary)
            SetValue(SummaryDayDataProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SummaryDayDataProperty As DependencyProperty = DependencyProperty.Register(
         "SummaryDayData",
          GetType(SummaryDaySummary),
          GetType(MasterCalendarControl),
          New FrameworkPropertyMetadata(New SummaryDaySummary, New PropertyChangedCallback(AddressOf OnSummaryDayDataChanged)))

    Private Shared Sub OnSummaryDayDataChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, MasterCalendarControl).OnSummaryDayDataChanged(e)
    End Sub

    ''' <summary>
    ''' Order matters here. The old summary's handlers are removed so it no longer drives this
    ''' control. The new summary refreshes its node list before NodeList is rebuilt from it. The
    ''' collection handler is detached, the rebuild runs once directly, and only then is the handler
    ''' attached. Removing before adding keeps a repeated assignment of the same summary from
    ''' stacking a second subscription.
    ''' </summary>
    Protected Overridable Sub OnSummaryDayDataChanged(e As DependencyPropertyChangedEventArgs)
        Dim oldSummary = TryCast(e.OldValue, SummaryDaySummary)
        If oldSummary IsNot Nothing Then
            ' Delegates are matched by target and method, so a new delegate built from the same
            ' AddressOf removes the one added earlier.
            RemoveHandler oldSummary.CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf OnSummaryDaySummaryCollectionChanged)
            RemoveHandler oldSummary.ItemsChangedEvent, New ICalendarSummary.ItemsChangedEventEventHandler(AddressOf OnSummaryDaySummaryItemsChanged)
        End If
        SummaryDayData.RefreshNodeList()
        RemoveHandler CType(SummaryDayData, ThreadSafeObservableCollection(Of ICalendarSummary)).CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf OnSummaryDaySummaryCollectionChanged)
        SummaryDaySummaryCollectionChanged()

        AddHandler CType(SummaryDayData, ThreadSafeObservableCollection(Of ICalendarSummary)).CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf OnSummaryDaySummaryCollectionChanged)

        ' The same remove-then-add pattern is used for ItemsChangedEvent, whose handler is an
        ' empty overridable hook.
        RemoveHandler SummaryDayData.ItemsChangedEvent, New ICalendarSummary.ItemsChangedEventEventHandler(AddressOf OnSummaryDaySummaryItemsChanged)
        AddHandler SummaryDayData.ItemsChangedEvent, New ICalendarSummary.ItemsChangedEventEventHandler(AddressOf OnSummaryDaySummaryItemsChanged)
    End Sub

    ''' <summary>
    ''' Any change to the summary collection reruns the full NodeList rebuild; the event arguments
    ''' are ignored.
    ''' </summary>
    Protected Overridable Sub OnSummaryDaySummaryCollectionChanged(Sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        SummaryDaySummaryCollectionChanged()
    End Sub

    Protected Overridable Sub OnSummaryDaySummaryItemsChanged()
    End Sub

#End Region

#Region "MiniMonthDayTemplate Property"

    Public Property MiniMonthDayTemplate As DataTemplate
        Get
            Return GetValue(MiniMonthDayTemplateProperty)
        End Get
        Set(value As DataTemplate)
            SetValue(MiniMonthDayTemplateProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default template is looked up in the application's resources once, when the shared field
    ''' is initialized. Application.Current must exist by then, and if the key is absent the default
    ''' is Nothing. Later changes to that resource do not update this default.
    ''' </summary>
    Public Shared ReadOnly MiniMonthDayTemplateProperty As DependencyProperty = DependencyProperty.Register(
            "MiniMonthDayTemplate",
            GetType(DataTemplate),
            GetType(MasterCalendarControl),
            New PropertyMetadata(CType(Application.Current.Resources("DefaultMiniMonthCalendarDayButtonTemplate"), DataTemplate))
        )

#End Region

#Region "IsSubTypeFilterPanelVisible Property"

    Public Property IsSubTypeFilterPanelVisible As Boolean
        Get
            Return GetValue(IsSubTypeFilterPanelVisibleProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsSubTypeFilterPanelVisibleProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The sub type filter panel defaults to visible and the return-to-view button to hidden;
    ''' neither property has a callback.
    ''' </summary>
    Public Shared ReadOnly IsSubTypeFilterPanelVisibleProperty As DependencyProperty = DependencyProperty.Register(
            "IsSubTypeFilterPanelVisible",
            GetType(Boolean),
            GetType(MasterCalendarControl),
            New FrameworkPropertyMetadata(True)
        )

#End Region

#Region "Is Return To View Button Visible"
    Public Property IsReturnToViewButtonVisible As Boolean
        Get
            Return GetValue(IsReturnToViewButtonVisibleProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsReturnToViewButtonVisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsReturnToViewButtonVisibleProperty As DependencyProperty = DependencyProperty.Register(
            "IsReturnToViewButtonVisible",
            GetType(Boolean),
            GetType(MasterCalendarControl),
            New FrameworkPropertyMetadata(False)
        )
#End Region

#Region "Protected Methods"
    Protected Overridable Sub OnSearchPanelChanged(e As DependencyPropertyChangedEventArgs)
    End Sub

#End Region
#Region "Public Methods"

    ''' <summary>
    ''' Both template parts are required: a missing SidePanel or MiniMonth throws, and a found
    ''' MiniMonth replaces the placeholder created in New. An item is added to the panel only when
    ''' it is not already a child and has no other parent, since a WPF element can have one logical
    ''' parent. This also stops repeated template applications from adding duplicates.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Me.SidePanel = TryCast(Me.Template.FindName("SidePanel", Me), MultiExpandPanel)
        Me.MiniMonth = TryCast(Me.Template.FindName("MiniMonth", Me), MiniMonthControl)

        If (Me.SidePanel Is Nothing) Then
            Throw New NullReferenceException("SidePanel Not Found In Template")
        End If
        If (Me.MiniMonth Is Nothing) Then
            Throw New NullReferenceException("MiniMonth Not Found In Template")
        End If

        If (Me.SidePanelItems.Count > 0) Then
            For Each it In Me.SidePanelItems
                If (Me.SidePanel.Children.Contains(it) = False AndAlso it.Parent Is Nothing) Then
                    Me.SidePanel.Children.Add(it)
                End If
            Next
        End If
    End Sub

#End Region

#Region "Private Methods"

    Private Sub SummaryDaySummaryCollectionChanged()
        '''''''''''''''''''''''''''''''''''''''''''''''''
        '   Select the first node in the list so the
        '   display is populated               
        '''''''''''''''''''''''''''''''''''''''''''''''''
        If (Me.SummaryDayData.NodeList.Count > 0) Then
            ' Shown nodes are captured from the current NodeList before it is replaced, because
            ' afterwards only the summary's nodes remain. Example: nodes 3 and 7 are shown and the
            ' new list holds 3 and 9. After the loop, node 3 is shown again, node 7 is gone, and
            ' node 9 keeps whatever ShowNode value the summary gave it.
            Dim ss = Me.NodeList.Where(Function(d) d.ShowNode = True).ToList
            Me.NodeList = Me.SummaryDayData.NodeList
            If ss.Count > 0 Then
                For Each cn In ss
                    ' Copies the loop variable into a local that the lambda below captures, giving
                    ' each iteration its own value.
                    Dim clinic = cn
                    Dim lst = Me.SummaryDayData.NodeList.Where(Function(d) d.NodeID = clinic.NodeID).ToList
                    If (lst.Count > 0) Then
                        ' Only the first match by NodeID is marked, so duplicate IDs in the new
                        ' list leave the later copies unchanged.
                        lst(0).ShowNode = True
                    End If

                Next
            End If
        End If

        ' Runs whether or not the node list was empty; SelectTopNode decides what gets selected.
        If Me.SummaryDayData.HasSelectedNode() = False Then
            Me.SummaryDayData.SelectTopNode()
        End If

    End Sub

#End Region

End Class
