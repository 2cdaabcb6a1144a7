Imports System.Globalization
Imports System.Windows.Data

Public Class ZeroOrGreaterConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Only strictly positive values give 1; zero and negatives give 0. Nothing converts to 0.
        If CDec(value) > 0 Then
            Const attach As Integer = 1
            Return attach
        Else
            Const attach As Integer = 0
            Return attach
        End If
    End Function

    ''' <summary>
    ''' One-way only; writing back always yields Nothing.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
