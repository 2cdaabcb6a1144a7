Imports Tormevo.Framework

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' One group on the calendar (a clinic) with its days; ShowNode says whether it is shown.
    ''' </summary>
    Public Class Node
        Inherits NotifyPropertyChangedBase

        Private m_ShowNode As Boolean

        Public Property NodeID As Integer
        Public Property Name As String
        Public Property NodeDayCollection As IEnumerable(Of ICalendarDay)

        Public Property ShowNode As Boolean
            Get
                Return m_ShowNode
            End Get
            Set(value As Boolean)
                m_ShowNode = value
                RaisePropertyChanged("ShowNode")
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The day summaries of the displayed month, with the list of groups (nodes) they belong to.
    ''' Relays ItemsChangedEvent of any day.
    ''' </summary>
    Public Class SummaryDaySummary
        Inherits ThreadSafeObservableCollection(Of ICalendarSummary)

        Public Event ItemsChangedEvent As ICalendarSummary.ItemsChangedEventEventHandler

        Public Property NodeList As List(Of Node) = New List(Of Node)

        ''' <summary>Builds one node per group of the days, in order of first appearance.</summary>
        Public Sub RefreshNodeList()
            NodeList = Me.Where(Function(d) d.Group IsNot Nothing).GroupBy(Function(d) d.Group.ID).
                Select(Function(g) New Node With {.NodeID = g.Key, .Name = g.First().Group.Name,
                                                  .NodeDayCollection = g.OfType(Of ICalendarDay)().ToList()}).ToList()
        End Sub

        Public Function HasSelectedNode() As Boolean
            Return NodeList.Any(Function(n) n.ShowNode)
        End Function

        Public Sub SelectTopNode()
            If NodeList.Count > 0 Then NodeList(0).ShowNode = True
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As ICalendarSummary)
            MyBase.InsertItem(index, item)
            AddHandler item.ItemsChangedEvent, AddressOf OnItemChanged
        End Sub

        Private Sub OnItemChanged()
            RaiseEvent ItemsChangedEvent()
        End Sub
    End Class

End Namespace
