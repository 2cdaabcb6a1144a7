' Multi-binding converter that picks display text for one cell of a data column. Plain columns
' show their value as text, while columns whose name ends in "ID" show a descriptive value that
' the wrapper looks up for the foreign key.
Imports System.Globalization
Imports System.Windows.Data
Imports Tormevo.Clinic.ViewModel

Public Class ForeignKeyToColumnNameMultiConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values As Object(), ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Values[1] = column wrapper object
        Dim columnWrapper = DirectCast(values(1), DataColumnWrapper)
        ' The suffix check is case-sensitive, so a column named "ProductId" shows its raw value.
        If Not columnWrapper.ColumnName.EndsWith("ID") Then
            Return columnWrapper.ColumnValue.ToString
        Else
            Return columnWrapper.GetDescriptiveValueForForeignKey
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(), ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
