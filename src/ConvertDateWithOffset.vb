' Shifts a bound date by a whole number of days given as the converter parameter, and shifts it
' back by the same amount when the binding writes to its source.
Imports System.Globalization
Imports System.Windows.Data

Public Class ConvertDateWithOffset
    Implements IValueConverter

    ' Will add the offset in days to the date
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim dtValue = CDate(value)
        Dim offset = CInt(parameter)

        Return dtValue.AddDays(offset)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim dtValue = CDate(value)
        Dim offset = CInt(parameter)

        ' Subtracting the same offset undoes Convert: an offset of 3 shows a date three days later
        ' and stores an edited date three days earlier.
        Return dtValue.AddDays(-offset)
    End Function
End Class
