Imports System.Windows

Public Class CalendarTimeSlotButton
  Inherits CalendarTimeSlotButtonBase

  Public Sub New()

  End Sub


  ''' <summary>
  ''' The end time always follows the start by LogicalInterval. For example, a 09:00 start with 30
  ''' minutes gives 09:30.
  ''' </summary>
  Public Overrides Sub OnStartTimeChanged(ByVal e As Date)

    MyBase.OnStartTimeChanged(e)
    EndTime = e.AddMinutes(LogicalInterval.TotalMinutes)

  End Sub

  ''' <summary>
  ''' A new interval moves the end as well, so the end keeps following the start.
  ''' </summary>
  Public Overrides Sub OnLogicalIntervalChanged(ByVal Value As TimeSpan)

    MyBase.OnLogicalIntervalChanged(Value)
    EndTime = StartTime.AddMinutes(Value.TotalMinutes)

  End Sub


End Class
