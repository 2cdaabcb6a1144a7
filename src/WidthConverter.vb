' Scales a bound width by a factor passed as the converter parameter, after trimming five units
' from positive widths.
Imports System.Globalization
Imports System.Windows.Data

Public Class WidthConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Positive widths lose 5 before scaling. For example, 205 with parameter 0.5 gives 200 *
        ' 0.5 = 100, while zero or negative widths are scaled as they are.
        Dim width = If(CDbl(value) > 0, CDbl(value) - 5, CDbl(value))
        Dim factor = CSng(parameter)
        Return width * factor
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException()
    End Function
End Class
