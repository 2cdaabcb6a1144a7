Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Data context of VendorCMP and of the VendorCommunication view it hosts: the vendor
    ''' application shown and what the signed-in user may do with it.
    ''' </summary>
    Public Class VendorCMPViewModel
        Inherits VendorViewModelBase

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            Dim application As DataRecord = FindFirst("VendorApplication")
            If application IsNot Nothing Then VendorApplicationID = application.Id
            Permissions = New VendorPermissions With {.CanEditVendor = UserCanEditVendors() AndAlso application IsNot Nothing}
        End Sub

#Region "Properties"
        ''' <summary>Id of the vendor application shown; Nothing when there is none.</summary>
        Public ReadOnly Property VendorApplicationID As String
        Public ReadOnly Property Permissions As VendorPermissions
#End Region

    End Class

    ''' <summary>What the signed-in user may do on a vendor screen.</summary>
    Public Class VendorPermissions
        Public Property CanEditVendor As Boolean

        ''' <summary>True when the fields show data the user may not change.</summary>
        Public ReadOnly Property [ReadOnly] As Boolean
            Get
                Return Not CanEditVendor
            End Get
        End Property
    End Class

End Namespace
