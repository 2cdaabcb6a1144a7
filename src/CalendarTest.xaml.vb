' Class that loads its markup in the constructor and holds calendar and button event handlers with
' empty bodies, so handling those events changes nothing.
Imports System.Windows.Controls
Imports System.Windows

Public Class CalendarTest

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Private Sub MonthControl_CalendarDayButtonMouseDoubleClick(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub MonthControl_SelectedDatesChanged(sender As Object, e As SelectionChangedEventArgs)
    End Sub


    Private Sub MonthControl_DisplayDateChanged(sender As Object, e As RoutedEventArgs)
    End Sub


    Private Sub TodayButton_Click(sender As Object, e As RoutedEventArgs)
    End Sub


End Class
