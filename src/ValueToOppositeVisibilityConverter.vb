' Turns a numeric value into a Visibility that shows the element only when the value is zero. It
' converts one way only.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class ValueToOppositeVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' CInt turns Nothing into 0, so Visible; 3 gives Hidden, which keeps layout space;
        ' non-numeric text throws.
        Return If(CInt(value) = 0, Visibility.Visible, Visibility.Hidden)

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
