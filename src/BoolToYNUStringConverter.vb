' Binding converter that shows a nullable Boolean as Yes, No or Unknown, so an unset value reads
' differently from False. It works in one direction only, since ConvertBack returns Nothing.
Option Strict On
Imports System.Windows.Data

Public Class BoolToYNUStringConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim TextString As String = String.Empty
        ' Nothing has to be tested before CBool, because CBool(Nothing) yields False and would
        ' show No instead of Unknown.
        If value Is Nothing Then
            TextString = "Unknown"
        Else
            If CBool(value) = True Then
                TextString = "Yes"
            Else
                TextString = "No"
            End If
        End If

        Return TextString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
