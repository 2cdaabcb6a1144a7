Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' One column value of a reference table row.
    ''' </summary>
    Public Class DataColumnWrapper

        Public Sub New(tableName As String, columnName As String, columnValue As Object)
            Me.TableName = tableName
            Me.ColumnName = columnName
            Me.ColumnValue = columnValue
        End Sub

#Region "Properties"
        Public ReadOnly Property TableName As String
        Public ReadOnly Property ColumnName As String
        Public ReadOnly Property ColumnValue As Object
#End Region

#Region "Methods"
        ''' <summary>
        ''' For a foreign key column, the description of the row it points at in the foreign table
        ''' (the mapped table, or the column name less its "ID"); the key itself when none is found.
        ''' </summary>
        Public Function GetDescriptiveValueForForeignKey() As String
            Dim key As String = If(ColumnValue Is Nothing, "", ColumnValue.ToString())
            Dim foreignTableName As String = ReferenceTableVM.GetActualForeignTableName(TableName, ColumnName)
            If String.IsNullOrEmpty(foreignTableName) Then foreignTableName = ColumnName.Remove(ColumnName.Length - 2)
            Return If(ReferenceTableVM.Describe(foreignTableName, key), key)
        End Function
#End Region

    End Class

End Namespace
