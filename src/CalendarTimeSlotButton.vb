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


End Class
