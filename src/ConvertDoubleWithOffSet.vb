' Adds a numeric converter parameter to a bound number for display and subtracts it on the way
' back, clamping both results at zero.
Imports System.Globalization
Imports System.Windows.Data

Public Class ConvertDoubleWithOffSet
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Don't let this go negative.
        Dim offset As Double = If(parameter Is Nothing, 0, CDbl(parameter))
        Dim startValue As Double = If(value Is Nothing, 0, CDbl(value))

        Return Math.Max(startValue + offset, 0)

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim offset As Double = If(parameter Is Nothing, 0, CDbl(parameter))
        Dim startValue As Double = If(value Is Nothing, 0, CDbl(value))

        ' Because of the clamp, a round trip can lose the source value: value 1 with offset -3
        ' shows 0, and 0 converted back gives 3.
        Return Math.Max(startValue - offset, 0)
    End Function
End Class
