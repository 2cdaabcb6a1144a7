Imports Tormevo.Clinic.ViewModel.Events
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' VendorViolationChoicesView: finds the violations recorded for a client ID (Enter in the
    ''' filter) and marks the ticked ones as chosen for the vendor (the footer buttons).
    ''' </summary>
    Public Class VendorViolationChoicesViewModel
        Inherits VendorViewModelBase

#Region "Fields"
        ''' <summary>
        ''' Entity that both the search and the saving of chosen violations use.
        ''' </summary>
        Private Const Entity As String = "VendorViolation"
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            SearchClientSingleCommand = New RelayCommand(AddressOf Search)
            CopyResultsSingleCommand = New RelayCommand(AddressOf CopyResults)
        End Sub

#Region "Properties"
        Public Property ClientIdFilter As String
        ''' <summary>
        ''' The collection is created once and only cleared and refilled, so the grid stays bound to
        ''' the same instance.
        ''' </summary>
        Public ReadOnly Property Results As New ObservableCollection(Of ViolationChoice)
        Public ReadOnly Property SearchClientSingleCommand As ICommand
        Public ReadOnly Property CopyResultsSingleCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>Lists the violations of the client ID given (or of the filter); an empty ID finds nothing.</summary>
        Private Sub Search(parameter As Object)
            ' A command parameter, when given, takes precedence over the filter text.
            Dim clientId As String = If(parameter, ClientIdFilter)
            ClearValidationErrors("ClientIdFilter")
            ' Results are cleared before validation, so a refused search also empties the grid.
            Results.Clear()
            If String.IsNullOrWhiteSpace(clientId) Then
                AddValidationError("ClientIdFilter", New ArgumentException("Enter a client ID."))
                Return
            End If
            ' The ID is trimmed, so spaces typed around it still find the client's violations.
            For Each record As DataRecord In m_Facade.Search(Entity, New Dictionary(Of String, String) From {{"ClientNumber", clientId.Trim()}})
                Results.Add(New ViolationChoice With {.Record = record})
            Next
            ' The count shows how many violations the search found, including zero.
            ShowStatus(String.Format("{0} violation(s) found.", Results.Count))
        End Sub

        ''' <summary>Marks the ticked violations as chosen; with none ticked nothing is saved.</summary>
        Private Sub CopyResults(parameter As Object)
            ClearValidationErrors("Results")
            ' The ticked rows are copied to a list first, so replacing each Record in the loop
            ' below does not change what is iterated.
            Dim ticked As List(Of ViolationChoice) = Results.Where(Function(r) r.IsChecked).ToList()
            If ticked.Count = 0 Then
                AddValidationError("Results", New ArgumentException("Tick the violations to choose."))
                Return
            End If
            For Each choice As ViolationChoice In ticked
                ' The flag is set on the record before it is saved, so the facade receives it as
                ' Y.
                choice.Record("Chosen") = "Y"
                ' The saved record replaces the row's record; IsChecked is left as it was, so the
                ' row stays ticked.
                choice.Record = m_Facade.Save(Entity, choice.Record)
            Next
            ShowStatus(String.Format("{0} violation(s) chosen.", ticked.Count))
        End Sub
#End Region

    End Class

    ''' <summary>A violation row of VendorViolationChoicesView.</summary>
    Public Class ViolationChoice
        Public Property Record As DataRecord
        ''' <summary>
        ''' The tick is kept only on the row and is never written to the record.
        ''' </summary>
        Public Property IsChecked As Boolean

        Public ReadOnly Property ProgramId As String
            Get
                Return Record("ProgramId")
            End Get
        End Property

        Public ReadOnly Property ViolationType As String
            Get
                Return Record("ViolationType")
            End Get
        End Property

        Public ReadOnly Property ClientNumber As String
            Get
                Return Record("ClientNumber")
            End Get
        End Property

        Public ReadOnly Property DateAdded As String
            Get
                ' The date is shown exactly as the record stores it, without parsing.
                Return Record("DateAdded")
            End Get
        End Property
    End Class

End Namespace
