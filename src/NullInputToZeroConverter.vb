' Replaces a missing or blank bound value with the Integer 0 in both binding directions, so a
' blank entry writes 0 back to the source. Every other value passes through unchanged.
Imports System.Globalization
Imports System.Windows.Data

Public Class NullInputToZeroConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' CStr turns non-text values such as 5 into "5", which is not blank, so only Nothing,
        ' empty text or whitespace-only text becomes 0.
        If value Is Nothing OrElse String.IsNullOrWhiteSpace(CStr(value)) Then
            Return CInt(0)
        Else
            Return value
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If value Is Nothing OrElse String.IsNullOrWhiteSpace(CStr(value)) Then
            Return CInt(0)
        Else
            Return value
        End If

    End Function
End Class
