' Turns a numeric value into 1 when it is above zero and 0 otherwise; there is no reverse
' conversion.
Imports System.Globalization
Imports System.Windows.Data

Public Class ZeroOrGreaterConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The comparison uses Decimal, so 0.01 gives 1 while 0 and -3 give 0. The results are
        ' Integer values, not Boolean.
        If CDec(value) > 0 Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
