' Multi-binding converter that shows an element only when every bound value is True and collapses
' it otherwise. ConvertBack throws, so it suits one-way bindings only.
Imports System.Windows
Imports System.Windows.Data

Public Class BooleanAndToVisibilityMultiValueConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As Type,
                ByVal parameter As Object,
                ByVal culture As System.Globalization.CultureInfo
               ) As Object Implements IMultiValueConverter.Convert

        ' With no values bound, the element stays collapsed rather than visible.
        If values Is Nothing OrElse values.Count = 0 Then
            Return Visibility.Collapsed
        End If

        ' Cast unboxes each element as All walks the values, and All stops at the first False. A
        ' non-Boolean reached before that point throws InvalidCastException.
        Dim x As IEnumerable(Of Boolean) = values.Cast(Of Boolean)()
        Return If(x.All(Function(b) b), Visibility.Visible, Visibility.Collapsed)

    End Function

    Public Function ConvertBack(ByVal value As Object, _
                                ByVal targetTypes() As Type, _
                                ByVal parameter As Object, _
                                ByVal culture As System.Globalization.CultureInfo) As Object() _
                                Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
