' A time slot button that labels itself with its start time and derives its end time from
' LogicalInterval, both declared in the base class.
Imports System.Windows
Imports System.Windows.Markup
Imports Tormevo.Clinic.ViewModel

Public Class CalendarDayTimePresenterContent : Inherits CalendarTimeSlotButtonBase
    Public Shared ReadOnly DisplayDateProperty As DependencyProperty = DependencyProperty.Register("DisplayDate", GetType(String), GetType(CalendarDayTimePresenterContent), New PropertyMetadata(String.Empty))

    Public Property DisplayDate() As String
        Get
            Return DirectCast(GetValue(DisplayDateProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(DisplayDateProperty, value)
        End Set
    End Property

    Private Sub CalendarDayTimePresenterContent_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        SetDisplayDate()
    End Sub

    Public Overrides Sub OnStartTimeChanged(e As Date)
        MyBase.OnStartTimeChanged(e)
        ' EndTime follows each new start: a 9:00 start with a 30-minute interval gets 9:30.
        Me.EndTime = e.AddMinutes(Me.LogicalInterval.TotalMinutes)
        SetDisplayDate()
    End Sub

    Sub SetDisplayDate()
        ' The h:mm tt format gives values such as 9:05 AM; the AM/PM designator comes from the
        ' current culture.
        Me.DisplayDate = Me.StartTime.ToString("h:mm tt")
    End Sub


End Class
