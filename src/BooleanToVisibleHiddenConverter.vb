' Maps a Boolean to Visible or Hidden, so a hidden element still keeps its place in the layout.
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

''' <summary>
''' Converts a boolean to a Visibility (Visible or Hidden) for some control.
''' </summary>
Public Class BooleanToVisibleHiddenConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' CBool converts the bound value first, so the string "False" or the number 0 gives
        ' Hidden.
        Return If(CBool(value), Visibility.Visible, Visibility.Hidden)
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
