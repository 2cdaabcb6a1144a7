' Converts between a time string and a TimeSpan that is written back as hours and minutes.
Imports System.Globalization
Imports System.Windows.Data

Public Class StringToTimeSpanConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim timeStamp As TimeSpan
        ' The parse result is ignored, so a failed parse leaves TimeSpan.Zero. For example, "abc"
        ' yields 00:00:00, while "1:30" yields 01:30:00.
        TimeSpan.TryParse(CStr(value), timeStamp)

        Return timeStamp
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Days and seconds are dropped, so 1.02:05:30 becomes "2:05".
        Return (CType(value, TimeSpan)).ToString("h\:mm")
    End Function
End Class
