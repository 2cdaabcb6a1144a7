Imports System.Globalization

''' <summary>
''' Shows a day on a tab header: a date or week day as the day's name.
''' </summary>
Public Class DayOnTabConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then Return culture.DateTimeFormat.GetDayName(DirectCast(value, Date).DayOfWeek)
        If TypeOf value Is DayOfWeek Then Return culture.DateTimeFormat.GetDayName(DirectCast(value, DayOfWeek))
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
