Imports System.Globalization

Namespace Converters

    ''' <summary>Passes a date through; an empty value becomes Nothing (no date) on the way back.</summary>
    Public Class NullableDateTimeConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return value
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Empty or whitespace text clears the date instead of failing to convert.
            If value Is Nothing OrElse String.IsNullOrWhiteSpace(value.ToString()) Then Return Nothing
            Dim d As Date
            ' A value that is already a Date is returned unchanged without parsing.
            If TypeOf value Is Date Then Return value
            ' The CType to Date? keeps both branches nullable; without it the If would type as
            ' Date and Nothing would become Date.MinValue. Text that does not parse with the
            ' binding's culture gives Nothing.
            Return If(Date.TryParse(value.ToString(), culture, DateTimeStyles.None, d), CType(d, Date?), Nothing)
        End Function

    End Class

End Namespace
