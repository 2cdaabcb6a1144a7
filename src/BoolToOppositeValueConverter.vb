' Converter that negates a Boolean in both directions, so one flag can drive a property that means
' its opposite.
Imports System.Windows.Data

Public Class BoolToOppositeValueConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type,
            ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As _
            Object Implements IValueConverter.Convert

        ' CType turns Nothing into False, so a null value converts to True.
        If CType(value, Boolean) = True Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type,
            ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As _
            Object Implements IValueConverter.ConvertBack

        Return If(CType(value, Boolean) = True, False, True)

    End Function
End Class
