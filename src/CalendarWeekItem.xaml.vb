' Represents one day cell of the week view as a content control that carries three bindable
' values: the day's date, a command for selecting it, and a flag that marks it as blocked. It only
' stores these values, and templates and bindings decide how they are used.
Imports System.Windows
Imports System.Windows.Input

Public Class CalendarWeekItem
    Inherits System.Windows.Controls.ContentControl

    ''' <summary>
    ''' The default date is read from TormevoDateAndTimeForView.TormevoDateTime when the property
    ''' registers.
    ''' </summary>
    Public Shared ReadOnly DayProperty As DependencyProperty = _
        DependencyProperty.Register("Day", GetType(DateTime), GetType(CalendarWeekItem), _
        New PropertyMetadata(Tormevo.ViewModel.TormevoDateAndTimeForView.TormevoDateTime))

    Public Property Day() As DateTime
        Get
            Return CType(GetValue(DayProperty), DateTime)
        End Get
        Set(ByVal value As DateTime)
            SetValue(DayProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' Defaults to one RoutedCommand created at registration and shared by every item that doesn't
    ''' set its own.
    ''' </summary>
    Public Shared ReadOnly ItemSelectedCommandProperty As DependencyProperty = _
        DependencyProperty.Register("ItemSelectedCommand", GetType(Windows.Input.ICommand), _
        GetType(CalendarWeekItem), New PropertyMetadata(New RoutedCommand))

    Public Property ItemSelectedCommand() As Windows.Input.ICommand
        Get
            Return CType(GetValue(ItemSelectedCommandProperty), Windows.Input.ICommand)
        End Get
        Set(ByVal value As Windows.Input.ICommand)
            SetValue(ItemSelectedCommandProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsBlockedDayProperty As DependencyProperty = _
        DependencyProperty.Register("IsBlockedDay", GetType(Boolean), _
        GetType(CalendarWeekItem), New PropertyMetadata(False))

    Public Property IsBlockedDay() As Boolean
        Get
            Return CType(GetValue(IsBlockedDayProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsBlockedDayProperty, value)
        End Set
    End Property
End Class
