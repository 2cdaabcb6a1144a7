Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Global.Tormevo.Clinic.ViewModel
''' <summary>The SystemDefined appointment profile screen.</summary>
Public Class SystemDefinedAppointmentType
    Inherits AppointmentProfileBase

    Public Sub New()
        Me.New(DataServicesFactory.GetDataFacade())
    End Sub

    Public Sub New(facade As DataFacadeProxy)
        MyBase.New(facade)
        Load()
    End Sub

    Protected Overrides ReadOnly Property Kind As String
        Get
            Return "SystemDefined"
        End Get
    End Property

End Class
End Namespace
