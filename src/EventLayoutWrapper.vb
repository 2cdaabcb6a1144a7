' Computes where one calendar event is drawn inside a day container. ContainerHeight maps the 1440
' minutes of a day onto vertical space, and ContainerWidth is split evenly among ColumnCount
' columns. Column, ColumnCount and the container sizes are set from outside. Width,
' ColumnPosition, TopPosition and Height are recomputed on each read from those values and from
' the wrapped event's times. Each setter announces the derived properties that depend on it,
' wrapped-event time changes are relayed the same way, and IsSelected raises EventSelected or
' EventUnSelected only on a real change.
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel
Imports System.ComponentModel
Imports System.Windows.Input
Public Class EventLayoutWrapper
    Inherits NotifyPropertyChangedBase
    Implements IDuration

    Dim m_Column As Integer = 0
    Dim m_EventData As ICalendarEvent
    Dim m_ContainerHeight As Double = 0
    Dim m_ContainerWidth As Double = 0
    Dim m_IsSelected As Boolean = False
    Dim m_ColumnCount As Integer
    Dim m_Width As Double

    Public Event EventSelected(EventData As ICalendarEvent)
    Public Event EventUnSelected(EventData As ICalendarEvent)
    Public Event EventsActivated(EventData As ICalendarEvent)

    ''' <summary>
    ''' Builds a new RelayCommand on each read. Executing it raises EventSelected without changing
    ''' IsSelected.
    ''' </summary>
    Public ReadOnly Property GotoDayCommand As ICommand
        Get
            Dim Action As New Action(Of Object)(AddressOf OnEventsSelected)
            Dim Command As New RelayCommand(Action)
            Return Command
        End Get
    End Property

    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            ' Ignores a repeated value, so the selection events fire only when the state actually
            ' changes.
            If m_IsSelected = value Then Return
            m_IsSelected = value
            RaisePropertyChanged("IsSelected")
            If value Then
                RaiseEvent EventSelected(EventData)
            Else
                RaiseEvent EventUnSelected(EventData)
            End If
        End Set
    End Property

    Public Property ColumnCount() As Integer
        Get
            Return m_ColumnCount
        End Get
        Set(ByVal value As Integer)
            m_ColumnCount = value
            ' Width and ColumnPosition both depend on ColumnCount, so they are announced with it.
            RaisePropertyChanged("ColumnCount", "Width", "ColumnPosition")
        End Set
    End Property

    Public Property Column() As Integer
        Get
            Return m_Column
        End Get
        Set(ByVal value As Integer)
            m_Column = value
            RaisePropertyChanged("Column", "ContainerWidth", "Width", "ColumnPosition")
        End Set
    End Property

    Public Property EventData() As ICalendarEvent
        Get
            Return m_EventData
        End Get
        Set(ByVal value As ICalendarEvent)
            Dim OldNotifier As INotifyPropertyChanged = TryCast(m_EventData, INotifyPropertyChanged)
            If OldNotifier IsNot Nothing Then RemoveHandler OldNotifier.PropertyChanged, AddressOf OnEventDataPropertyChanged
            m_EventData = value
            ' The value must implement INotifyPropertyChanged. The CType throws for any other
            ' type, after the field has already been assigned.
            AddHandler CType(m_EventData, INotifyPropertyChanged).PropertyChanged, AddressOf OnEventDataPropertyChanged
            RaisePropertyChanged()
        End Set
    End Property

    Public ReadOnly Property CanModifyEvent As Boolean
        Get
            ' CalendarEvent and FamilyAppointmentEvent decide for themselves. Any other event
            ' counts as modifiable only when both its start date and its end date fall before
            ' today.
            Dim Calendar As CalendarEvent = TryCast(m_EventData, CalendarEvent)
            Dim Family As FamilyAppointmentEvent = TryCast(m_EventData, FamilyAppointmentEvent)
            If Calendar IsNot Nothing Then
                Return Calendar.CanModifyEvent
            ElseIf Family IsNot Nothing Then
                Return Family.CanModifyEvent
            Else
                Return CType(m_EventData, IDuration).StartTime.Date < Now.Date AndAlso CType(m_EventData, IDuration).EndTime.Date < Now.Date
            End If
        End Get
    End Property

    Public ReadOnly Property IsPastEvent As Boolean
        Get
            ' An event is past once its end has gone by. An event ending at 14:00 today is past at
            ' 14:05 but not at 13:55.
            Return CType(m_EventData, IDuration).EndTime.Date < Now.Date OrElse (CType(m_EventData, IDuration).EndTime.Date = Now.Date AndAlso CType(m_EventData, IDuration).EndTime.TimeOfDay < Now.TimeOfDay)
        End Get
    End Property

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
            ' Uses the time of day only, ignoring the date. For 23:00 to 01:00 the next day, this
            ' gives 60 − 1380 = −1320.
            Return EndTime.TimeOfDay.TotalMinutes - StartTime.TimeOfDay.TotalMinutes
        End Get
        Set(ByVal value As Double)
            EndTime = StartTime.AddMinutes(value)
        End Set
    End Property

    Public Property ContainerHeight() As Double
        Get
            Return m_ContainerHeight
        End Get
        Set(ByVal value As Double)
            m_ContainerHeight = value
            RaisePropertyChanged("ContainerHeight", "Height", "TopPosition")
        End Set
    End Property

    Public Property Width() As Double
        Get
            ' Max keeps the divisor at least 1 while ColumnCount is still 0. A ContainerWidth of
            ' 300 with 3 columns gives 100.
            Return ContainerWidth / Math.Max(ColumnCount, 1)
        End Get
        Set(ByVal value As Double)
            ' The value is discarded; Width is always derived, and this setter only re-announces
            ' it.
            RaisePropertyChanged("Width")
        End Set
    End Property

    Public Property ContainerWidth() As Double
        Get
            Return m_ContainerWidth
        End Get
        Set(ByVal value As Double)
            m_ContainerWidth = value
            RaisePropertyChanged("Width", "ContainerWidth", "ColumnPosition")
        End Set
    End Property

    Public Property Height() As Double
        Get
            If ContainerHeight = 0 Then
                Return 0
            Else
                ' Scales the event's fraction of a day to the container. Ninety minutes in a
                ' container 720 high gives 90/1440*720 = 45.
                Return TimeInMinutes / 1440 * ContainerHeight
            End If
        End Get
        Set(ByVal value As Double)
        End Set
    End Property

    Public Property ColumnPosition() As Double
        Get
            ' Column 2 at a width of 100 starts at 200.
            Return Column * Width
        End Get
        Set(ByVal value As Double)
        End Set
    End Property

    Public Property TopPosition() As Double
        Get
            If ContainerHeight = 0 Then
                Return 0
            Else
                ' 09:00 is 540 minutes into the day, so in a container 720 high the top is
                ' 540/1440*720 = 270.
                Return StartTime.TimeOfDay.TotalMinutes / 1440 * ContainerHeight
            End If
        End Get
        Set(ByVal value As Double)
        End Set
    End Property

    Private Sub OnEventDataPropertyChanged(ByVal Sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "StartTime", "EndTime"
                ' Relays each time change together with the three values derived from the event's
                ' times.
                RaisePropertyChanged(e.PropertyName, "TimeInMinutes", "Height", "TopPosition")
        End Select
    End Sub

    Private Sub OnEventsSelected(ByVal Value As Object)
        RaiseEvent EventSelected(EventData)
    End Sub

End Class
