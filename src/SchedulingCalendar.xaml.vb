' Lays out calendar events side by side. BuildList feeds events to Add in start-time order. Add
' wraps each event and sets its column to the number of already-placed wrappers whose times
' overlap it. ColumnCount then reports how many distinct columns the wrappers use.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports Tormevo.Clinic.View.MasterCalendarValueConverters
Imports Tormevo.Clinic.ViewModel

Public Class EventLayoutWrapperCollection
    Public Property Events As IList(Of EventLayoutWrapper) = New List(Of EventLayoutWrapper)

    Public ReadOnly Property ColumnCount() As Integer
        Get
            Dim ColCount As Integer = 0
            ' This counts distinct column numbers rather than taking the highest plus one, so
            ' wrappers in columns 0 and 2 give 2.
            For Each Col In (From Item In Me.Events Select Item.Column).Distinct
                ColCount += 1
            Next
            Return ColCount
        End Get
    End Property

    Public Sub BuildList(Events As IList(Of ICalendarEvent))
        ' Sorting first matters because Add only compares against wrappers already in Events.
        ' Events is not cleared, so repeated calls append.
        For Each CalendarEvent In (From _Event As ICalendarEvent In Events Order By _Event.StartTime)
            Me.Add(CalendarEvent)
        Next
    End Sub

    Public Sub Add(ByVal NewItem As ICalendarEvent)
        Dim GeneratedWrapper As New EventLayoutWrapper With {
                                          .EventData = NewItem
                                          }
        ' This counts every earlier wrapper that overlaps the new one, with end times exclusive.
        ' For example, if A is 9:00–10:00, B at 9:30–10:30 gets 1. C at 10:15–11:00 overlaps only
        ' B, so it also gets 1 and shares B's column.
        Dim ConflictingEventsCount As Integer = (From _Item As EventLayoutWrapper In Me.Events
                                                 Where GeneratedWrapper.StartTime <= _Item.StartTime AndAlso GeneratedWrapper.EndTime > _Item.StartTime OrElse
                                                 GeneratedWrapper.StartTime >= _Item.StartTime AndAlso GeneratedWrapper.StartTime < _Item.EndTime OrElse
                                                 GeneratedWrapper.StartTime >= _Item.StartTime AndAlso GeneratedWrapper.EndTime <= _Item.EndTime).Count

        GeneratedWrapper.Column = ConflictingEventsCount

        Dim DUMMYCalendar As New System.Windows.Controls.DatePicker

        Me.Events.Add(GeneratedWrapper)
    End Sub

End Class

Namespace MasterCalendarValueConverters

Public Class MultiConvertNodeAndDayToIsBlockedDay
    Implements IMultiValueConverter
    Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        Return True
    End Function

    Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

End Namespace
