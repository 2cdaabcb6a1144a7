' Picks a flag image path for a Boolean: red for true, green for false. ConvertBack returns
' Nothing, so the binding is effectively one-way.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class BooleanToImportanceFlagConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' A Nothing value converts to False and gets the green flag.
        Return If(CBool(value), "\Resources\Images\flag_red.png", "\Resources\Images\flag_green.png")
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class
