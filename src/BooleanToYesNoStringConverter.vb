' Binding converter that displays a Boolean as Yes or No. ConvertBack returns Nothing, so the
' converter serves display only.
Option Strict On
Imports System.Windows.Data

Public Class BooleanToYesNoStringConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim TextString As String = String.Empty
        ' Unlike BoolToYNUStringConverter, a Nothing value passes through CBool as False here and
        ' shows No, not Unknown.
        If CBool(value) = True Then
            TextString = "Yes"
            Return TextString
        Else
            TextString = "No"
            Return TextString
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
