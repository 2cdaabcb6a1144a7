Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Peer group definition (DefinePeerGroupView): the geographic area and type of the peer
    ''' group, saved as soon as the user changes an item of the section.
    ''' </summary>
    Public Class DefinePeerGroupViewModel
        Inherits VendorViewModelBase

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            Dim areas As List(Of GeographicAreaItem) = m_Facade.GetReferenceList("GeographicArea").Select(Function(r) New GeographicAreaItem With {.CodeText = r.Code, .Description = r.Description}).ToList()
            ContactProfile = New PeerGroupProfile(Me, areas, If(FindFirst("PeerGroup"), New DataRecord()))
        End Sub

#Region "Properties"
        ''' <summary>The peer group shown and edited.</summary>
        Public ReadOnly Property ContactProfile As PeerGroupProfile
#End Region

#Region "Methods"
        ''' <summary>
        ''' Saves the peer group after a change of the section (Receptor ItemChanged); a peer group
        ''' without a geographic area is not saved.
        ''' </summary>
        Public Sub ItemChanged()
            ClearValidationErrors("GeographicArea")
            If String.IsNullOrEmpty(ContactProfile.GeographicArea) Then
                AddValidationError("GeographicArea", New ArgumentException("Choose the geographic area of the peer group."))
                PageIsDirty = True
                Return
            End If
            ContactProfile.Record = m_Facade.Save("PeerGroup", ContactProfile.Record)
            PageIsDirty = False
            ShowStatus("The peer group is saved.")
        End Sub

        ''' <summary>Records that the value is not a geographic area of the list.</summary>
        Friend Sub RejectLocation(value As Object)
            ClearValidationErrors("GeographicArea")
            AddValidationError("GeographicArea", New ArgumentException(String.Format("'{0}' is not a geographic area.", value)))
        End Sub
#End Region

    End Class

    ''' <summary>A geographic area as the peer group's combo box lists it.</summary>
    Public Class GeographicAreaItem
        Public Property CodeText As String
        Public Property Description As String
    End Class

    ''' <summary>The peer group record behind DefinePeerGroupView's section.</summary>
    Public Class PeerGroupProfile
        Inherits NotifyPropertyChangedBase

        Private ReadOnly m_Owner As DefinePeerGroupViewModel

        Public Sub New(owner As DefinePeerGroupViewModel, areas As List(Of GeographicAreaItem), record As DataRecord)
            m_Owner = owner
            FranchiseLocations = areas
            Me.Record = record
        End Sub

        Public Property Record As DataRecord
        Public ReadOnly Property FranchiseLocations As List(Of GeographicAreaItem)

        ''' <summary>Code of the chosen geographic area; the user chooses it through SelectLocation.</summary>
        Public ReadOnly Property GeographicArea As String
            Get
                Return Record("GeographicArea")
            End Get
        End Property

        ''' <summary>The peer group type the user types.</summary>
        Public Property UserMiddleName As String
            Get
                Return Record("Type")
            End Get
            Set(value As String)
                Record("Type") = value
                RaisePropertyChanged("UserMiddleName")
            End Set
        End Property

        ''' <summary>Takes the area the user chose (Receptor SelectLocation); an unknown code is refused.</summary>
        Public Sub SelectLocation(value As Object)
            Dim code As String = If(value, "").ToString()
            If Not FranchiseLocations.Any(Function(a) a.CodeText = code) Then
                m_Owner.RejectLocation(value)
                Return
            End If
            Record("GeographicArea") = code
            RaisePropertyChanged("GeographicArea")
        End Sub
    End Class

End Namespace
