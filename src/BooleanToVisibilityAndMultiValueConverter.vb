' Shows an element only when every bound value is True, and collapses it when any one is False.
Imports System.Linq
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>Implements a boolean "AND" as a multibinding converter that returns a Visibility.</summary>
Public Class BooleanToVisibilityAndMultiValueConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' No values leaves the element visible, which matches All returning True for an empty
        ' sequence.
        If values Is Nothing OrElse values.Count() = 0 Then
            Return Visibility.Visible
        End If

        ' Collapsed rather than Hidden frees the element's layout space. With True and False the
        ' result is Collapsed.
        Return If((From b As Boolean In values).All(Function(b) b), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
