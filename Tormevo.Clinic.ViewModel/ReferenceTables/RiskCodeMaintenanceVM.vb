Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The risk codes: the reference table RiskCode, read through the shared reference tables.
    ''' </summary>
    Public Class RiskCodeMaintenanceVM
        Inherits ViewModelBase

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            ReferenceTables.Facade = facade
            RiskCodes = ReferenceTables.GetList("RiskCode")
        End Sub

        ''' <summary>The risk codes (Code, Description).</summary>
        Public ReadOnly Property RiskCodes As List(Of ReferenceItem)

    End Class

End Namespace
