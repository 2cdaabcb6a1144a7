Imports System.Globalization

Namespace Converters

    ''' <summary>True shows, False (or Nothing) collapses; IsInverted swaps the two.</summary>
    Public Class BooleanToVisibilityConverter
        Implements IValueConverter

        Public Property IsInverted As Boolean

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Only a real Boolean True counts as shown; Nothing, a string "True" or any other
            ' object all count as False.
            Dim shown As Boolean = TypeOf value Is Boolean AndAlso CBool(value)
            ' Xor flips the result when inverted: shown True with IsInverted True gives False, so
            ' the element is Collapsed.
            Return If(shown Xor IsInverted, Visibility.Visible, Visibility.Collapsed)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Hidden and Collapsed both map back to False, or to True when inverted.
            Return (TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible) Xor IsInverted
        End Function

    End Class

End Namespace
