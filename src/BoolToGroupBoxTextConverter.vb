' One-way binding converter that turns a Boolean into group box caption text: True gives the
' foster-child participant label and False gives the plain label. ConvertBack returns Nothing
' rather than a Boolean.
Option Strict On
Imports System.Windows.Data

Public Class BoolToGroupBoxTextConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim TextString As String = String.Empty
        ' CBool(Nothing) yields False, so a missing value gets the plain label, while a
        ' non-Boolean string such as "abc" throws.
        If CBool(value) = True Then
            TextString = "Participant(Foster Child)"
            Return TextString
        Else
            TextString = "Participant"
            Return TextString
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
