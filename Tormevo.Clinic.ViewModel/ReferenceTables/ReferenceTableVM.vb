Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The reference tables as the data server lists them: which table a foreign key field points
    ''' at (list ReferenceTableForeignKey, code "Table.Field"), which column describes a row of a
    ''' table (list ReferenceTableDisplayColumn) and the rows of a table (the list of its name).
    ''' The lists last loaded serve the Shared lookups of the converters.
    ''' </summary>
    Public Class ReferenceTableVM

#Region "Fields"
        Private Const ForeignKeyListName As String = "ReferenceTableForeignKey"
        Private Const DisplayColumnListName As String = "ReferenceTableDisplayColumn"
        Private Shared m_Current As ReferenceTableVM
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_Lists As New Dictionary(Of String, List(Of ReferenceItem))(StringComparer.OrdinalIgnoreCase)
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            m_Current = Me
        End Sub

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
            If m_Current Is Nothing Then m_Current = New ReferenceTableVM()
            Dim list As List(Of ReferenceItem) = Nothing
            SyncLock m_Current.m_Lists
                If Not m_Current.m_Lists.TryGetValue(listName, list) Then
                    list = m_Current.m_Facade.GetReferenceList(listName)
                    m_Current.m_Lists(listName) = list
                End If
            End SyncLock
            Return list
        End Function
#End Region

    End Class

End Namespace
