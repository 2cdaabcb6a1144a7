Imports System.Data
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A reference table for the editing grid: its rows read from the data server as a table whose
    ''' columns are the records' fields, the type of each column, and the tables its key fields
    ''' ("...ID") look their values up in.
    ''' </summary>
    Public Class EditReferenceTableVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_ReferenceTableData As New DataSet()
        Private ReadOnly m_TableColumnSchemaInformation As New DataTable("Schema")
#End Region

#Region "Constructors"
        ''' <summary>Reads the table and the tables its key fields name.</summary>
        Public Sub New(facade As DataFacadeProxy, tableName As String)
            m_Facade = facade
            m_TableColumnSchemaInformation.Columns.Add("Column_Name")
            m_TableColumnSchemaInformation.Columns.Add("Data_Type")
            m_ReferenceTableData.Tables.Add(ReadTable(tableName))
            For Each column As DataColumn In ItemList.Columns
                m_TableColumnSchemaInformation.Rows.Add(column.ColumnName, If(column.ColumnName.EndsWith("Date"), "date", "varchar"))
                If IsForeignKeyColumn(column.ColumnName) Then
                    m_ReferenceTableData.Tables.Add(ReadTable(column.ColumnName.Substring(0, column.ColumnName.Length - 2)))
                End If
            Next
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The rows of the table, with its record ids in the column ID.</summary>
        Public ReadOnly Property ItemList As DataTable
            Get
                Return m_ReferenceTableData.Tables(0)
            End Get
        End Property

        ''' <summary>Per column (Column_Name) its type (Data_Type): "date" for fields named ...Date.</summary>
        Public ReadOnly Property TableColumnSchemaInformation As DataTable
            Get
                Return m_TableColumnSchemaInformation
            End Get
        End Property

        ''' <summary>The table first, then one table per key field, named by the field without "ID".</summary>
        Public ReadOnly Property ReferenceTableData As DataSet
            Get
                Return m_ReferenceTableData
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>The record id column is not shown.</summary>
        Public Function GetColumnNamesToHide(tableName As String) As List(Of String)
            Return New List(Of String) From {"ID"}
        End Function

        ''' <summary>A field named ...ID (not the record id) holds the id of a row of another table.</summary>
        Public Function IsForeignKeyColumn(columnName As String) As Boolean
            Return columnName <> "ID" AndAlso columnName.EndsWith("ID")
        End Function

        Private Function ReadTable(tableName As String) As DataTable
            Dim records As List(Of DataRecord) = m_Facade.Search(tableName, New Dictionary(Of String, String))
            Dim table As New DataTable(tableName)
            table.Columns.Add("ID")
            For Each field As String In records.SelectMany(Function(r) r.Fields.Keys).Distinct()
                If Not table.Columns.Contains(field) Then table.Columns.Add(field)
            Next
            For Each record As DataRecord In records
                Dim row As DataRow = table.NewRow()
                row("ID") = record.Id
                For Each field In record.Fields
                    row(field.Key) = field.Value
                Next
                table.Rows.Add(row)
            Next
            Return table
        End Function
#End Region

    End Class

End Namespace
