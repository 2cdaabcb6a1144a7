' Lays out calendar events in side-by-side columns so that events with overlapping times never
' share a column. Setting CalendarEvents runs OnCalendarEventsChanged, which calls Refresh.
' Refresh sorts the events and passes them one at a time through EventLayoutWrapperCollection.Add,
' which picks each event's column. It then publishes the resulting wrappers through
' EventItemCollection. Inside this class the name EventLayoutWrapper resolves to the nested type,
' which adapts an ICalendarEvent to IDuration and re-raises its time changes.
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Public Class CalendarEventsLayoutPanel
    Inherits Canvas

    Protected m_ColumnPosition As IList(Of Double) = New List(Of Double)
    Public Shared ReadOnly EventButtonStyeProperty As DependencyProperty = DependencyProperty.Register("EventButtonStye", GetType(Style), GetType(CalendarEventsLayoutPanel), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' The change callback runs only when the property is given a different list. Adding items to
    ''' or removing them from the same list does not reach Refresh here.
    ''' </summary>
    Public Shared ReadOnly CalendarEventsProperty As DependencyProperty = DependencyProperty.Register("CalendarEvents", GetType(IList(Of ICalendarEvent)), GetType(CalendarEventsLayoutPanel), New PropertyMetadata(Nothing, AddressOf OnCalendarEventsChanged))
    Public Shared ReadOnly EventItemCollectionProperty As DependencyProperty = DependencyProperty.Register("EventItemCollection", GetType(IList(Of EventLayoutWrapper)), GetType(CalendarEventsLayoutPanel), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Both command properties default to a RoutedCommand created once at registration, so panels
    ''' that never set them share that one instance.
    ''' </summary>
    Public Shared ReadOnly EventActivatedProperty As DependencyProperty = DependencyProperty.Register("EventActivated", GetType(ICommand), GetType(CalendarEventsLayoutPanel), New PropertyMetadata(New RoutedCommand))
    Public Shared ReadOnly EventSelectedProperty As DependencyProperty = DependencyProperty.Register("EventSelected", GetType(ICommand), GetType(CalendarEventsLayoutPanel), New PropertyMetadata(New RoutedCommand))

    ''' <summary>
    ''' Assigns columns one event at a time. Each Add compares the new event with every item already
    ''' placed, so the result depends on the order in which events are added.
    ''' </summary>
    Public Class EventLayoutWrapperCollection
        Dim m_Events As IList(Of EventLayoutWrapper) = New List(Of EventLayoutWrapper)

        Public ReadOnly Property Events() As IList(Of EventLayoutWrapper)
            Get
                Return (m_Events)
            End Get
        End Property

        ''' <summary>
        ''' Counts the distinct Column values, giving 0 when the collection is empty. Add always
        ''' takes the lowest free column, so the columns in use run from 0 to n-1 without gaps, and
        ''' this count equals the highest column plus one.
        ''' </summary>
        Public ReadOnly Property ColumnCount As Integer
            Get
                Dim Result As Integer = 0
                For Each ColumnNumber In (From Item In Events Select Item.Column Distinct)
                    Result += 1
                Next
                Return Result
            End Get
        End Property

        ''' <summary>
        ''' Returns a deferred filter over Events, so enumerating it later also sees items added
        ''' after the call. An index that no item holds gives an empty sequence.
        ''' </summary>
        Default Public ReadOnly Property Column(Index As Integer) As IEnumerable(Of EventLayoutWrapper)
            Get
                Return Events.Where(Function(Item As EventLayoutWrapper) Item.Column = Index)
            End Get
        End Property

        ''' <summary>
        ''' Adds events in the order given. Refresh passes a sorted sequence, so earlier and longer
        ''' events claim the lower columns.
        ''' </summary>
        Public Sub BuildList(Events As IEnumerable(Of ICalendarEvent))
            For Each iEvent In Events
                Add(iEvent)
            Next
        End Sub

        Public Sub Add(NewItem As ICalendarEvent)
            ' The wrapper reads StartTime and EndTime through EventData, so NewItem must be
            ' castable to IDuration and must implement INotifyPropertyChanged for the EventData
            ' setter.
            Dim EventItem As New EventLayoutWrapper With {.EventData = NewItem}
            ' An item overlaps when the new event starts before it ends and ends after it starts,
            ' so an item with the same start counts, and one ending exactly when the new event
            ' starts does not.
            Dim OverlappingColumns = Events.Where(Function(_Item As EventLayoutWrapper) EventItem.StartTime < _Item.EndTime AndAlso EventItem.EndTime > _Item.StartTime).Select(Function(_Item) _Item.Column).ToList
            ' The column is the lowest one that no overlapping item holds. Example: items
            ' 09:00–10:00 in column 0 and 09:30–10:30 in column 1 with a new event 10:15–11:00
            ' give column 0.
            EventItem.Column = 0
            While OverlappingColumns.Contains(EventItem.Column)
                EventItem.Column += 1
            End While
            Events.Add(EventItem)
        End Sub

    End Class


    ''' <summary>
    ''' Pairs one ICalendarEvent with its assigned column and exposes the event's times through
    ''' IDuration.
    ''' </summary>
    Public Class EventLayoutWrapper
        Implements INotifyPropertyChanged, IDuration

        Dim m_Column As Integer
        Dim m_EventData As ICalendarEvent

        Public Property Column() As Integer
            Get
                Return m_Column
            End Get
            Set(ByVal value As Integer)
                m_Column = value
                RaisePropertyChanged("Column")
            End Set
        End Property

        Public Property EventData() As ICalendarEvent
            Get
                Return m_EventData
            End Get
            Set(ByVal value As ICalendarEvent)
                ' Unhooks the previous event before replacing it, so the old event no longer
                ' raises notifications through this wrapper.
                Dim OldNotifier As INotifyPropertyChanged = TryCast(m_EventData, INotifyPropertyChanged)
                If OldNotifier IsNot Nothing Then RemoveHandler OldNotifier.PropertyChanged, AddressOf OnEventDataPropertyChanged
                m_EventData = value
                ' The value must implement INotifyPropertyChanged. This is a CType rather than a
                ' TryCast, so any other type throws here after m_EventData has already been
                ' replaced.
                AddHandler CType(m_EventData, INotifyPropertyChanged).PropertyChanged, AddressOf OnEventDataPropertyChanged
                RaisePropertyChanged("EventData", "StartTime", "EndTime")
            End Set
        End Property


        ''' <summary>
        ''' Reads and writes go straight to the wrapped event and nothing is stored here, so
        ''' EventData must be set before the times are used.
        ''' </summary>
        Public Property EndTime As Date Implements IDuration.EndTime
            Get
                Return CType(EventData, IDuration).EndTime
            End Get
            Set(value As Date)
                CType(EventData, IDuration).EndTime = value
            End Set
        End Property

        Public Property StartTime As Date Implements IDuration.StartTime
            Get
                Return CType(EventData, IDuration).StartTime
            End Get
            Set(value As Date)
                CType(EventData, IDuration).StartTime = value
            End Set
        End Property
        Public Property TimeInMinutes As Double
            Get
                ' DateDiff counts minute boundaries between the two full dates, so a span across
                ' midnight is measured whole: 23:30 to 00:45 the next day gives 75.
                Return DateDiff(DateInterval.Minute, StartTime, EndTime)
            End Get
            Set(ByVal value As Double)
                ' Only EndTime moves; StartTime stays fixed.
                EndTime = StartTime.AddMinutes(value)
            End Set
        End Property

        ''' <summary>
        ''' Relays only time changes, adding TimeInMinutes because it is derived from both times.
        ''' </summary>
        Private Sub OnEventDataPropertyChanged(ByVal Sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case "StartTime", "EndTime"
                    RaisePropertyChanged(e.PropertyName, "TimeInMinutes")
            End Select
        End Sub


        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged


        ''' <summary>
        ''' Raises one notification for each property that Reflection.FindProperties returns for the
        ''' runtime type.
        ''' </summary>
        Public Sub RaisePropertyChanged()
            For Each _Property As System.Reflection.PropertyInfo In Reflection.FindProperties(Me.GetType)
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(_Property.Name))
            Next
        End Sub

        Protected Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
            For Each member As String In PropertyNames
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(member))
            Next
        End Sub
        Protected Sub OnPropertyChanged(args As System.ComponentModel.PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, args)
        End Sub


    End Class

    Public Property EventButtonStye() As Style
        Get
            Return GetValue(EventButtonStyeProperty)
        End Get
        Set(ByVal value As Style)
            SetValue(EventButtonStyeProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' When the property is unset, each read returns a new empty collection that is not stored, so
    ''' items added to it are lost. Assign a list to populate the panel.
    ''' </summary>
    Public Property CalendarEvents() As IList(Of ICalendarEvent)
        Get
            Dim _EventCollection = GetValue(CalendarEventsProperty)
            If _EventCollection Is Nothing Then
                Return New ThreadSafeObservableCollection(Of ICalendarEvent)
            Else
                Return _EventCollection
            End If
        End Get
        Set(value As IList(Of ICalendarEvent))
            SetValue(CalendarEventsProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' When the property is unset, each read likewise returns a fresh empty list that is not kept.
    ''' </summary>
    Public Property EventItemCollection() As IList(Of EventLayoutWrapper)
        Get
            If GetValue(EventItemCollectionProperty) Is Nothing Then
                Return (New List(Of EventLayoutWrapper))
            Else
                Return GetValue(EventItemCollectionProperty)
            End If
        End Get
        Set(ByVal value As IList(Of EventLayoutWrapper))
            SetValue(EventItemCollectionProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Forwards the shared static callback to the panel instance whose value changed.
    ''' </summary>
    Protected Shared Sub OnCalendarEventsChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        CType(d, CalendarEventsLayoutPanel).OnCalendarEventsChanged(e)
    End Sub

    Public Property EventActivated() As ICommand
        Get
            Return GetValue(EventActivatedProperty)
        End Get
        Set(ByVal value As ICommand)
            SetValue(EventActivatedProperty, value)
        End Set
    End Property

    Public Property EventSelected() As ICommand
        Get
            Return GetValue(EventSelectedProperty)
        End Get
        Set(ByVal value As ICommand)
            SetValue(EventSelectedProperty, value)
        End Set
    End Property

    Protected Sub OnCalendarEventsChanged(ByVal e As DependencyPropertyChangedEventArgs)
        Refresh()
    End Sub

    ''' <summary>
    ''' Events are sorted by StartTime ascending, then by EndTime descending. For example, with
    ''' 09:00–11:00 and 09:00–10:00, the longer event comes first and takes column 0, and the
    ''' shorter one takes column 1.
    ''' </summary>
    Public Sub Refresh()
        Dim Result = (From Items In CalendarEvents
                      Select Items
                      Order By Items.StartTime, Items.EndTime Descending)
        Dim EventData As EventLayoutWrapperCollection = New EventLayoutWrapperCollection
        EventData.BuildList(Result)
        Dim Count As Integer = EventData.ColumnCount
        ' Replaces the whole list rather than editing the old one, so bindings receive one
        ' property change for the new layout.
        EventItemCollection = EventData.Events
    End Sub

End Class
