Imports System.Globalization

Namespace Converters

    ''' <summary>A "Y"/"N" field shown as a check box: "Y" is True; True goes back as "Y", False as "N".</summary>
    Public Class StringToBooleanYNValueConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return String.Equals(If(value, "").ToString(), "Y", StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return If(TypeOf value Is Boolean AndAlso CBool(value), "Y", "N")
        End Function

    End Class

End Namespace
