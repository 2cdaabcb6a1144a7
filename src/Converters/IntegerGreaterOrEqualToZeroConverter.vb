Imports System.Globalization

Namespace Converters

    ''' <summary>
    ''' An integer typed in a text box: a whole number of zero or more goes back to the source;
    ''' other text leaves the source as it is.
    ''' </summary>
    Public Class IntegerGreaterOrEqualToZeroConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return If(value Is Nothing, "", value.ToString())
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim number As Integer
            If Integer.TryParse(If(value, "").ToString(), NumberStyles.Integer, culture, number) AndAlso number >= 0 Then Return number
            Return Binding.DoNothing
        End Function

    End Class

End Namespace
