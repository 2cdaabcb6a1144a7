Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel.Common

    ''' <summary>
    ''' VendorOwnerDuplicateFound: the owner being saved (first row) and the existing contacts of the
    ''' same name with their household members. The user picks an existing contact to be the owner,
    ''' or ticks IsNewContact to save the owner as a new contact. The view reads IsNewContact and
    ''' IsViewingDuplicateContact as attached properties of the rows and of this data context, so
    ''' these are DependencyObjects.
    ''' </summary>
    Public Class VendorOwnerDuplicateViewModel
        Inherits DependencyObject

#Region "Attached properties"
        ''' <summary>True on the rows of existing contacts: their salutation is shown, not edited.</summary>
        Public Shared ReadOnly IsViewingDuplicateContactProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("IsViewingDuplicateContact", GetType(Boolean), GetType(VendorOwnerDuplicateViewModel), New PropertyMetadata(False))

        ''' <summary>True when the owner is to be saved as a new contact.</summary>
        Public Shared ReadOnly IsNewContactProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("IsNewContact", GetType(Boolean), GetType(VendorOwnerDuplicateViewModel), New PropertyMetadata(False))

        Public Shared Function GetIsViewingDuplicateContact(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(IsViewingDuplicateContactProperty))
        End Function

        Public Shared Sub SetIsViewingDuplicateContact(element As DependencyObject, value As Boolean)
            element.SetValue(IsViewingDuplicateContactProperty, value)
        End Sub

        Public Shared Function GetIsNewContact(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(IsNewContactProperty))
        End Function
#End Region

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_Owner As VendorOwnerViewModel
#End Region

        Public Sub New(facade As DataFacadeProxy, owner As VendorOwnerViewModel, matches As IEnumerable(Of DataRecord))
            m_Facade = facade
            m_Owner = owner
            ClientContactsData = New List(Of ClientContactsData) From {New ClientContactsData(owner.SelectedVendorOwner.Contact, New List(Of HouseholdMemberData))}
            For Each contact As DataRecord In matches
                Dim members = m_Facade.Search("HouseholdMember", New Dictionary(Of String, String) From {{"ContactId", contact.Id}}).Select(Function(m) New HouseholdMemberData(m)).ToList()
                Dim row As New ClientContactsData(contact, members)
                SetIsViewingDuplicateContact(row, True)
                members.ForEach(Sub(m) SetIsViewingDuplicateContact(m, True))
                ClientContactsData.Add(row)
            Next
            SaveCommand = New RelayCommand(AddressOf Save)
            BackCommand = New RelayCommand(Sub(p) NavigationManager.NavigateBack(Nothing))
        End Sub

#Region "Properties"
        Public ReadOnly Property ClientContactsData As List(Of ClientContactsData)
        Public Property SelectedClientContactsDataItem As ClientContactsData
        Public ReadOnly Property SaveCommand As ICommand
        Public ReadOnly Property BackCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>
        ''' Saves the owner as a new contact (IsNewContact) or makes the chosen existing contact the
        ''' owner, then goes back to the owner view; with neither, nothing is saved and a warning says so.
        ''' </summary>
        Private Sub Save(parameter As Object)
            Dim chosen As ClientContactsData = SelectedClientContactsDataItem
            If GetIsNewContact(Me) Then
                m_Owner.SaveOwner(New DataRecord With {.Fields = New Dictionary(Of String, String)(m_Owner.SelectedVendorOwner.Contact.Fields)})
            ElseIf chosen IsNot Nothing AndAlso GetIsViewingDuplicateContact(chosen) Then
                m_Owner.SaveOwner(chosen.Contact)
            Else
                ShowStatus("Choose one of the existing contacts, or tick 'This is a new contact'.", StatusMessageTypeEnum.Warning)
                Return
            End If
            NavigationManager.NavigateBack(Nothing)
        End Sub
#End Region

    End Class

    ''' <summary>A contact row of VendorOwnerDuplicateFound.</summary>
    Public Class ClientContactsData
        Inherits DependencyObject

        Public Sub New(contact As DataRecord, members As List(Of HouseholdMemberData))
            Me.Contact = contact
            householdMembers = members
        End Sub

        Public ReadOnly Property Contact As DataRecord
        Public ReadOnly Property householdMembers As List(Of HouseholdMemberData)

        Public Property cntc_title_cd As String
            Get
                Return Contact("Salutation")
            End Get
            Set(value As String)
                If Not VendorOwnerDuplicateViewModel.GetIsViewingDuplicateContact(Me) Then Contact("Salutation") = value
            End Set
        End Property

        Public ReadOnly Property ownr_firstname As String
            Get
                Return Contact("FirstName")
            End Get
        End Property

        Public ReadOnly Property ownr_mdl_name As String
            Get
                Return Contact("MiddleName")
            End Get
        End Property

        Public ReadOnly Property ownr_lastname As String
            Get
                Return Contact("LastName")
            End Get
        End Property
    End Class

    ''' <summary>A household member of an existing contact.</summary>
    Public Class HouseholdMemberData
        Inherits DependencyObject

        Private ReadOnly m_Record As DataRecord

        Public Sub New(record As DataRecord)
            m_Record = record
        End Sub

        Public Property cntc_title_cd As String
            Get
                Return m_Record("Salutation")
            End Get
            Set(value As String)
                If Not VendorOwnerDuplicateViewModel.GetIsViewingDuplicateContact(Me) Then m_Record("Salutation") = value
            End Set
        End Property

        Public ReadOnly Property hhold_mmbr_frst_nm As String
            Get
                Return m_Record("FirstName")
            End Get
        End Property

        Public ReadOnly Property hhold_mmbr_last_nm As String
            Get
                Return m_Record("LastName")
            End Get
        End Property
    End Class

End Namespace
