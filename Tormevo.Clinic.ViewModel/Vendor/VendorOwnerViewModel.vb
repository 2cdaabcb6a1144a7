Imports Tormevo.Clinic.ViewModel.Events
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Common
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' VendorOwnerView: the owner contact of a vendor's store. Saving (Enter) first looks for
    ''' contacts with the same name; when there are some, VendorOwnerDuplicateFound is shown to
    ''' choose one of them or keep the owner as a new contact.
    ''' </summary>
    Public Class VendorOwnerViewModel
        Inherits VendorViewModelBase

#Region "Fields"
        ''' <summary>
        ''' Entity of the store record, which holds the link to its owner in OwnerContactId.
        ''' </summary>
        Private Const VendorEntity As String = "Vendor"
        ''' <summary>
        ''' Entity of the owner contact; it is used by both the duplicate search and SaveOwner.
        ''' </summary>
        Private Const ContactEntity As String = "VendorContact"
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            ' Without a vendor record an empty one is used, so the view still binds.
            Dim vendor As DataRecord = If(FindFirst(VendorEntity), New DataRecord())
            ' The contact is fetched only when the vendor already names an owner; otherwise the
            ' next line edits an empty contact.
            Dim contact As DataRecord = If(vendor("OwnerContactId") Is Nothing, Nothing, m_Facade.GetRecord(ContactEntity, vendor("OwnerContactId")))
            SelectedVendorOwner = New VendorOwnerData(vendor, If(contact, New DataRecord()), ToListItems("Salutation"))
            SaveCommand = New RelayCommand(AddressOf Save)
        End Sub

#Region "Properties"
        Public ReadOnly Property SelectedVendorOwner As VendorOwnerData
        Public ReadOnly Property SaveCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>
        ''' Saves the owner; the last name is needed. Another contact of the same first and last name
        ''' leads to VendorOwnerDuplicateFound instead.
        ''' </summary>
        Private Sub Save(parameter As Object)
            ClearValidationErrors("cntc_lastname")
            ' A last name of only spaces is refused; the first name may be empty and is still used
            ' in the search.
            If String.IsNullOrWhiteSpace(SelectedVendorOwner.cntc_lastname) Then
                AddValidationError("cntc_lastname", New ArgumentException("Enter the owner's last name."))
                Return
            End If
            ' Contacts with the same first and last name are matched, and the owner's own record
            ' is removed by Id so that re-saving an existing owner does not match itself.
            Dim matches As List(Of DataRecord) = m_Facade.Search(ContactEntity, New Dictionary(Of String, String) From {
                {"FirstName", SelectedVendorOwner.cntc_firstname}, {"LastName", SelectedVendorOwner.cntc_lastname}}).Where(Function(r) r.Id <> SelectedVendorOwner.Contact.Id).ToList()
            If matches.Count > 0 Then
                ' Me is passed so the duplicate screen can call SaveOwner with the contact the
                ' user picks. This Save returns without saving, and the save happens from that
                ' screen.
                NavigationManager.Navigate(New ShellNavigationPayload With {.Destination = "VendorOwnerDuplicateFound", .DataContext = New VendorOwnerDuplicateViewModel(m_Facade, Me, matches), .IsDataContextNewObject = True, .Shell = Shells.Vendor})
                Return
            End If
            SaveOwner(SelectedVendorOwner.Contact)
        End Sub

        ''' <summary>Saves the contact as the vendor's owner.</summary>
        Friend Sub SaveOwner(contact As DataRecord)
            ' The contact is saved before the vendor because the vendor needs the Id of the saved
            ' contact.
            Dim saved As DataRecord = m_Facade.Save(ContactEntity, contact)
            ' The returned record replaces the edited one, so a new contact keeps its Id on later
            ' saves and is then excluded from its own duplicate search.
            SelectedVendorOwner.Contact = saved
            SelectedVendorOwner.Vendor("OwnerContactId") = saved.Id
            ' The vendor is saved with the new link and replaced by the record the facade returns.
            SelectedVendorOwner.Vendor = m_Facade.Save(VendorEntity, SelectedVendorOwner.Vendor)
            PageIsDirty = False
            ShowStatus("The vendor owner is saved.")
        End Sub
#End Region

    End Class

    ''' <summary>The vendor's store fields and its owner contact, as VendorOwnerView binds them.</summary>
    Public Class VendorOwnerData
        Inherits NotifyPropertyChangedBase

        Public Sub New(vendor As DataRecord, contact As DataRecord, salutations As List(Of VendorListItem))
            Me.Vendor = vendor
            Me.Contact = contact
            Me.Salutations = salutations
        End Sub

        ''' <summary>
        ''' Settable because SaveOwner replaces it with the record the facade returns.
        ''' </summary>
        Public Property Vendor As DataRecord
        ''' <summary>
        ''' Also settable for SaveOwner. The duplicate screen shows this record as its first row and
        ''' copies its fields when the owner is saved as a new contact.
        ''' </summary>
        Public Property Contact As DataRecord
        Public ReadOnly Property Salutations As List(Of VendorListItem)

        Public ReadOnly Property store_nm As String
            Get
                ' The store fields only read the Vendor record and are shown, never edited here.
                Return Vendor("StoreName")
            End Get
        End Property

        Public ReadOnly Property store_nb As String
            Get
                Return Vendor("StoreNumber")
            End Get
        End Property

        Public ReadOnly Property ownr_mcic_id As String
            Get
                Return Vendor("OwnerId")
            End Get
        End Property

        Public ReadOnly Property fsc_cd As String
            Get
                Return Vendor("FiscalCode")
            End Get
        End Property

        Public Property cntc_titl_cd As String
            Get
                Return Contact("Salutation")
            End Get
            Set(value As String)
                ' The contact setters write straight into the Contact record without raising
                ' change events; SaveOwner sends that same record to the facade.
                Contact("Salutation") = value
            End Set
        End Property

        Public Property cntc_firstname As String
            Get
                Return Contact("FirstName")
            End Get
            Set(value As String)
                Contact("FirstName") = value
            End Set
        End Property

        Public Property cntc_midl_name As String
            Get
                Return Contact("MiddleName")
            End Get
            Set(value As String)
                Contact("MiddleName") = value
            End Set
        End Property

        Public Property cntc_lastname As String
            Get
                Return Contact("LastName")
            End Get
            Set(value As String)
                ' Save validates this value and uses it in the duplicate search.
                Contact("LastName") = value
            End Set
        End Property

        Public Property cntc_sufx_cd As String
            Get
                Return Contact("Suffix")
            End Get
            Set(value As String)
                Contact("Suffix") = value
            End Set
        End Property
    End Class

End Namespace
