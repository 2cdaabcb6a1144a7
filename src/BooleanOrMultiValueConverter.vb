' Combines several bound values into one Boolean that is True when at least one of them is True.
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Data

''' <summary>Implements a boolean "OR" as a multibinding converter.</summary>
Public Class BooleanOrMultiValueConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' No values yields False, the identity value for OR.
        If values Is Nothing OrElse values.Count() = 0 Then
            Return False
        End If

        ' Each value is cast to Boolean, so any value that is not a Boolean makes the cast fail.
        ' With False and True the result is True.
        Return (From b As Boolean In values).Any(Function(b) b)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
