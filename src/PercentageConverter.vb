' Shows whole-number strings as percentages and strips the percent signs again when the bound
' value is written back.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Data

Public Class PercentageConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If Not String.IsNullOrEmpty(CStr(value)) Then
            Dim percent As Integer
            ' Only whole numbers qualify: "42" becomes "42%". A value like "4.5" or "abc" fails to
            ' parse and passes through unchanged, as do null and empty values.
            If [Integer].TryParse(CStr(value), percent) Then
                Return [String].Format("{0}%", percent)
            End If
        End If
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If Not String.IsNullOrEmpty(CStr(value)) Then
            ' Removes every percent sign, so "42%" comes back as the string "42".
            Return Regex.Replace(CStr(value), "%", [String].Empty)
        End If
        Return value
    End Function
End Class
