Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The state of the latest batch process (entity BatchProcess): Complete or In-Progress.
    ''' </summary>
    Public Class SingleProcessDetailVM
        Inherits ViewModelBase

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        ''' <summary>Reads the status of the latest process.</summary>
        Public Sub New(facade As DataFacadeProxy)
            Dim latest As DataRecord = facade.Search("BatchProcess", New Dictionary(Of String, String)).LastOrDefault()
            Status = If(latest Is Nothing OrElse String.IsNullOrEmpty(latest("Status")), "None", latest("Status"))
        End Sub

#Region "Properties"
        ''' <summary>Complete, In-Progress, or None when no process has run.</summary>
        Public ReadOnly Property Status As String
#End Region

    End Class

End Namespace
