Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The list of reference tables: add a table or delete one added here, one change at a time,
    ''' then save or cancel it.
    ''' </summary>
    Public Class ReferenceTableListVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_Pending As ReferenceTableEntry
        Private m_PendingIsDelete As Boolean
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            ReferenceTables.Facade = facade
            ReferenceTables.LoadCatalog()
            AddReferenceTableCommand = New RelayCommand(AddressOf AddReferenceTable, Function(p) Not SaveOrCancel)
            DeleteCommand = New RelayCommand(AddressOf Delete, Function(p) Not SaveOrCancel)
            SaveAllCommand = New RelayCommand(AddressOf SaveAll)
            CancelChangesCommand = New RelayCommand(AddressOf CancelChanges)
        End Sub

#Region "Properties"
        ''' <summary>The table chosen in the list.</summary>
        Public Property ReferenceTable As Object

        Public ReadOnly Property AddReferenceTableCommand As RelayCommand
        Public ReadOnly Property DeleteCommand As RelayCommand
        Public ReadOnly Property SaveAllCommand As RelayCommand
        Public ReadOnly Property CancelChangesCommand As RelayCommand

        ''' <summary>True while a change waits to be saved or cancelled.</summary>
        Public ReadOnly Property SaveOrCancel As Boolean
            Get
                Return m_Pending IsNot Nothing
            End Get
        End Property

        ''' <summary>True while a change waits (the menu then offers Save and Cancel).</summary>
        Public ReadOnly Property OneMoreThanNewOrMatchSaved As Boolean
            Get
                Return SaveOrCancel
            End Get
        End Property

        Public ReadOnly Property Tables As ReferenceTableCatalog
            Get
                Return ReferenceTables.Catalog
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>Adds a new table, named NewTable with the first free number.</summary>
        Public Sub AddReferenceTable(parameter As Object)
            Dim number As Integer = 1
            While Tables.RefTableList.Any(Function(t) t.RefTableName = "NewTable" & number)
                number += 1
            End While
            Dim added As New ReferenceTableEntry With {.RefTableName = "NewTable" & number, .RefTableDescription = "New reference table", .IsNew = True}
            Tables.RefTableList.Add(added)
            ReferenceTable = added
            SetPending(added, False)
        End Sub

        ''' <summary>Takes the chosen table off the list until saved; tables of the server's reference data stay.</summary>
        Public Sub Delete(parameter As Object)
            Dim chosen As ReferenceTableEntry = TryCast(ReferenceTable, ReferenceTableEntry)
            If chosen Is Nothing Then Return
            If chosen.IsBuiltIn Then
                ShowStatus(String.Format("{0} belongs to the reference data and is not deleted here.", chosen.RefTableName), StatusMessageTypeEnum.Warning)
                Return
            End If
            Tables.RefTableList.Remove(chosen)
            SetPending(chosen, True)
        End Sub

        ''' <summary>Saves the waiting change: the added table, or the deletion.</summary>
        Public Sub SaveAll(parameter As Object)
            If m_Pending Is Nothing Then Return
            Dim record As New DataRecord With {.Id = m_Pending.RecordId}
            record("Name") = m_Pending.RefTableName
            record("Description") = m_Pending.RefTableDescription
            If m_PendingIsDelete Then record("Deleted") = "True"
            m_Facade.Save("ReferenceTable", record)
            SetPending(Nothing, False)
            ReferenceTables.LoadCatalog()
            ShowStatus("The reference tables are saved.")
        End Sub

        ''' <summary>Drops the waiting change.</summary>
        Public Sub CancelChanges(parameter As Object)
            If m_Pending Is Nothing Then Return
            If m_PendingIsDelete Then Tables.RefTableList.Add(m_Pending) Else Tables.RefTableList.Remove(m_Pending)
            SetPending(Nothing, False)
        End Sub

        Private Sub SetPending(entry As ReferenceTableEntry, isDelete As Boolean)
            m_Pending = entry
            m_PendingIsDelete = isDelete
            PageIsDirty = entry IsNot Nothing
            RaisePropertyChanged("SaveOrCancel")
            RaisePropertyChanged("OneMoreThanNewOrMatchSaved")
            AddReferenceTableCommand.RaiseCanExecuteChanged()
            DeleteCommand.RaiseCanExecuteChanged()
        End Sub
#End Region

    End Class

End Namespace
