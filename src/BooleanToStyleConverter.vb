' Applies the Style passed as the converter parameter when the bound value is True, and no style
' otherwise.
Imports System.Globalization
Imports System.Windows.Data

Public Class BooleanToStyleConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' CBool also accepts strings such as "True" and numbers, where any nonzero number counts
        ' as True.
        If CBool(value) Then
            Return CType(parameter, System.Windows.Style)
        Else
            Return Nothing
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
