Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A new family (ApplicantView): its address, with the states and counties to pick from, a
    ''' command that clears it and one that checks in every participant living there.
    ''' </summary>
    Public Class NewFamilyViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            States = facade.GetReferenceList("State").Select(Function(s) New AddressChoice(s)).ToList()
            Counties = facade.GetReferenceList("County").Select(Function(c) New AddressChoice(c)).ToList()
            ClearAddressCommand = New RelayCommand(Sub(o) ClearAddress())
            CheckInbyAddressCommand = New RelayCommand(Sub(o) CheckInByAddress())
        End Sub

#Region "Properties"
        Public ReadOnly Property States As List(Of AddressChoice)
        Public ReadOnly Property Counties As List(Of AddressChoice)

        ''' <summary>The family's address.</summary>
        Public Property Current As New FamilyAddress

        ''' <summary>True while the address may be changed.</summary>
        Public Property IsEditable As Boolean = True

        Public ReadOnly Property ClearAddressCommand As ICommand
        Public ReadOnly Property CheckInbyAddressCommand As ICommand
#End Region

#Region "Methods"
        Private Sub ClearAddress()
            Current = New FamilyAddress
            RaisePropertyChanged("Current")
        End Sub

        ''' <summary>
        ''' Checks in every stored participant at the address (first line and zip) for today;
        ''' the address must be given.
        ''' </summary>
        Public Function CheckInByAddress() As Integer
            ClearValidationErrors("Current")
            If String.IsNullOrWhiteSpace(Current.Address1) OrElse String.IsNullOrWhiteSpace(Current.Zip) Then
                AddValidationError("Current", New ArgumentException("Enter the address and zip to check in the participants living there."))
                Return 0
            End If
            Dim residents As List(Of DataRecord) = m_Facade.Search("Participant", Criteria("Address1", Current.Address1.Trim(), "Zip", Current.Zip.Trim()))
            For Each resident As DataRecord In residents
                m_Facade.Save("CheckIn", New DataRecord With {.Fields = Criteria("ParticipantId", resident.Id, "Date", Date.Today.ToString("yyyy-MM-dd"))})
            Next
            ShowStatus(String.Format("{0} participant(s) at this address checked in.", residents.Count))
            Return residents.Count
        End Function
#End Region

    End Class

    ''' <summary>A state or county to pick (Key, shown as Association or Name).</summary>
    Public Class AddressChoice
        Public Sub New(item As ReferenceItem)
            Key = item.Code
            Name = item.Description
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property Association As String
            Get
                Return Name
            End Get
        End Property
    End Class

    ''' <summary>An address being entered.</summary>
    Public Class FamilyAddress
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property City As String
        Public Property State_Id As String
        Public Property County_Id As String
        Public Property Zip As String
    End Class

End Namespace
