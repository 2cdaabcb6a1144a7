' WPF converter that shows a zero or missing value as blank text, and turns blank text back into
' zero.
Imports System.Windows.Data

Public Class BlankZeroNumericDefaultValueConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type,
             ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As _
             Object Implements IValueConverter.Convert

        Dim strValue As String
        strValue = If(value Is Nothing, "", value.ToString())
        ' Only the exact text "0" is blanked, so "0.0" or "00" pass through as written.
        If strValue = "0" Then
            strValue = ""
        End If

        Return strValue
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type,
             ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As _
             Object Implements IValueConverter.ConvertBack

        ' Blank input comes back as the Integer 0. Any other value is returned unchanged, as the
        ' same object the control supplied.
        If value Is Nothing OrElse value.ToString().Length = 0 Then
            Return 0
        Else
            Return value
        End If

    End Function
End Class
