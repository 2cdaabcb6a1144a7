Imports System.Windows.Data
Imports System.Globalization

''' <summary>
''' A value converter that adds convertes and adds to or subtracts from it, passed in as a paramter
''' to either increase or decrease its value.
''' </summary>
Public Class AdditiveDoubleConverter
    Implements IValueConverter

    ''' <summary>
    ''' Adds the ConverterParameter to the bound double and clamps the result at zero: 5 with
    ''' "-8" gives 0.
    ''' </summary>
    Private Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' value must be a boxed Double; Nothing or an Integer throws here.
        Dim newValue = DirectCast(value, Double)
        'Add the passed in value
        Dim amountToAdd = CType(parameter, Double)
        Try
            If amountToAdd <> 0 Then newValue += amountToAdd
        Catch ex As Exception
            'swallow exception, just don't add anything.
        End Try
        Return If(newValue < 0, 0, newValue)
    End Function

    ''' <summary>
    ''' Only clamps negatives to zero; the parameter is not subtracted back.
    ''' </summary>
    Private Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim newValue = DirectCast(value, Double)
        Return If(newValue < 0, 0, newValue)
    End Function
End Class
