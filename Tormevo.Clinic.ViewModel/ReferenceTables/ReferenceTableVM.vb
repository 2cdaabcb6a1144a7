Imports Tormevo.ProxyService

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The reference tables as the data server lists them: which table a foreign key field points
    ''' at (list ReferenceTableForeignKey, code "Table.Field"), which column describes a row of a
    ''' table (list ReferenceTableDisplayColumn) and the rows of a table (the list of its name).
    ''' The lists are the shared ReferenceTables', read once through its Facade.
    ''' </summary>
    Public Class ReferenceTableVM

#Region "Fields"
        Private Const ForeignKeyListName As String = "ReferenceTableForeignKey"
        Private Const DisplayColumnListName As String = "ReferenceTableDisplayColumn"
#End Region

#Region "Methods"
        ''' <summary>
        ''' The table that the field of the table points at; Nothing when the list names none.
        ''' </summary>
        Public Shared Function GetActualForeignTableName(tableName As String, fieldName As String) As String
            Return Describe(ForeignKeyListName, tableName & "." & fieldName)
        End Function

        ''' <summary>
        ''' The column that describes a row of the table; Nothing when the list names none.
        ''' </summary>
        Public Shared Function GetDisplayColumnNameForForeignTable(tableName As String) As String
            Return Describe(DisplayColumnListName, tableName)
        End Function

        ''' <summary>
        ''' The description of the code in the named list; Nothing when the list lacks the code.
        ''' </summary>
        Public Shared Function Describe(listName As String, code As String) As String
            Dim item As ReferenceItem = GetReferenceList(listName).FirstOrDefault(Function(i) String.Equals(i.Code, code, StringComparison.OrdinalIgnoreCase))
            Return If(item Is Nothing, Nothing, item.Description)
        End Function

        ''' <summary>
        ''' The named list from the data server, asked for once.
        ''' </summary>
        Public Shared Function GetReferenceList(listName As String) As List(Of ReferenceItem)
            Return ReferenceTables.GetList(listName)
        End Function
#End Region

    End Class

End Namespace
