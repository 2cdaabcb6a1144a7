Imports System.Globalization
Imports Tormevo.Clinic.View.Detail

Namespace Converters

    ''' <summary>
    ''' Gives the items of the ListDetail passed as ConverterParameter. When the bound value is a
    ''' list of codes (e.g. the codes a record allows), only the items with those codes are given;
    ''' any other bound value (a data context) gives the whole list.
    ''' </summary>
    Public Class ListFilterConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim list As ListDetail = TryCast(parameter, ListDetail)
            If list Is Nothing Then Return Nothing
            Dim codes As IEnumerable(Of String) = TryCast(value, IEnumerable(Of String))
            If codes Is Nothing OrElse TypeOf value Is String Then Return list.Items
            Return list.Items.Where(Function(i) codes.Contains(i.ListItemID)).ToList()
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

    End Class

End Namespace
