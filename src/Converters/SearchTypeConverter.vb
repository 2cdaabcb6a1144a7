Imports System.Globalization

Namespace Converters

    ''' <summary>
    ''' Joins a search-type value to one radio button: checked when the value's name equals the
    ''' ConverterParameter; checking the button sets the value to the parameter.
    ''' </summary>
    Public Class SearchTypeConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return value IsNot Nothing AndAlso parameter IsNot Nothing AndAlso String.Equals(value.ToString(), parameter.ToString(), StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            If Not (TypeOf value Is Boolean AndAlso CBool(value)) OrElse parameter Is Nothing Then Return Binding.DoNothing
            If targetType IsNot Nothing AndAlso targetType.IsEnum Then Return [Enum].Parse(targetType, parameter.ToString(), True)
            Return parameter
        End Function

    End Class

End Namespace
