Imports System.Globalization
Imports Tormevo.Framework

Namespace Framework.Commands.Converters

    ''' <summary>
    ''' Turns a view model's RevealStates into the share of a Reveal panel's content that shows:
    ''' 0 for Hidden, 1 for Revealed. Back, any share above 0 reads as Revealed.
    ''' </summary>
    Public Class RevealStateConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If TypeOf value Is RevealStates AndAlso CType(value, RevealStates) = RevealStates.Revealed Then Return 1.0
            Return 0.0
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return If(System.Convert.ToDouble(value, culture) > 0, RevealStates.Revealed, RevealStates.Hidden)
        End Function

    End Class

End Namespace
