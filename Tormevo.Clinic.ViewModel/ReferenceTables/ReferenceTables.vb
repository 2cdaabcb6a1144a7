Imports System.Collections.ObjectModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A reference table as the reference table list shows it.
    ''' </summary>
    Public Class ReferenceTableEntry

#Region "Properties"
        Public Property RefTableName As String
        Public Property RefTableDescription As String
        ''' <summary>True for a table of the server's reference data, which is not deleted here.</summary>
        Public Property IsBuiltIn As Boolean
        ''' <summary>The id of the record of a table added here.</summary>
        Public Property RecordId As String
        ''' <summary>True while the table is added but not saved.</summary>
        Public Property IsNew As Boolean

        ''' <summary>Added tables not yet saved show in blue.</summary>
        Public ReadOnly Property ColumnForeground As String
            Get
                Return If(IsNew, "Blue", "Black")
            End Get
        End Property
#End Region

    End Class

    ''' <summary>The list of the reference tables (data source key "ReferenceTables").</summary>
    Public Class ReferenceTableCatalog

        Public ReadOnly Property RefTableList As New ObservableCollection(Of ReferenceTableEntry)

    End Class

    ''' <summary>
    ''' The reference tables as the server gives them (GetReferenceList), shared by the reference-table
    ''' data sources and converters; each list is read once.
    ''' </summary>
    Public Module ReferenceTables

#Region "Fields"
        Private m_Facade As DataFacadeProxy
        Private ReadOnly m_Lists As New Dictionary(Of String, List(Of ReferenceItem))(StringComparer.OrdinalIgnoreCase)
#End Region

#Region "Properties"
        ''' <summary>The facade the lists are read through; setting one of another server forgets the lists read.</summary>
        Public Property Facade As DataFacadeProxy
            Get
                If m_Facade Is Nothing Then m_Facade = DataServicesFactory.GetDataFacade()
                Return m_Facade
            End Get
            Set(value As DataFacadeProxy)
                If Not Equals(value?.ServerAddress, m_Facade?.ServerAddress) Then
                    m_Lists.Clear()
                    Catalog.RefTableList.Clear()
                End If
                m_Facade = value
            End Set
        End Property

        ''' <summary>The one list of reference tables that the list screen and its data source share.</summary>
        Public ReadOnly Property Catalog As New ReferenceTableCatalog
#End Region

#Region "Methods"
        ''' <summary>The entries of the reference table.</summary>
        Public Function GetList(listName As String) As List(Of ReferenceItem)
            If String.IsNullOrEmpty(listName) Then Return New List(Of ReferenceItem)
            If Not m_Lists.ContainsKey(listName) Then m_Lists(listName) = Facade.GetReferenceList(listName)
            Return m_Lists(listName)
        End Function

        ''' <summary>The description of the code in the table; the code itself when the table has no such code.</summary>
        Public Function DescriptionOf(listName As String, code As String) As String
            Return If(ReferenceTableVM.Describe(listName, code), code)
        End Function

        ''' <summary>The code of the description in the table; the description itself when the table has no such entry.</summary>
        Public Function CodeOf(listName As String, description As String) As String
            Dim found As ReferenceItem = GetList(listName).FirstOrDefault(Function(i) String.Equals(i.Description, description, StringComparison.OrdinalIgnoreCase))
            Return If(found Is Nothing, description, found.Code)
        End Function

        ''' <summary>
        ''' Reads the list of reference tables again: those of the server's reference data, then
        ''' those added here and not deleted.
        ''' </summary>
        Public Sub LoadCatalog()
            Catalog.RefTableList.Clear()
            For Each table As ReferenceItem In Facade.GetReferenceList("ReferenceTables")
                Catalog.RefTableList.Add(New ReferenceTableEntry With {.RefTableName = table.Code, .RefTableDescription = table.Description, .IsBuiltIn = True})
            Next
            For Each record As DataRecord In Facade.Search("ReferenceTable", New Dictionary(Of String, String))
                If record("Deleted") <> "True" Then Catalog.RefTableList.Add(New ReferenceTableEntry With {.RefTableName = record("Name"), .RefTableDescription = record("Description"), .RecordId = record.Id})
            Next
        End Sub
#End Region

    End Module

End Namespace
