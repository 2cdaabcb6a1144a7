Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The state of the latest batch process (entity BatchProcess): Complete or In-Progress, and
    ''' the steps it reported (field Details, separated by ;) that SingleProcessDetailItemsControl lists.
    ''' </summary>
    Public Class SingleProcessDetailVM
        Inherits ViewModelBase

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        ''' <summary>Reads the status and steps of the latest process.</summary>
        Public Sub New(facade As DataFacadeProxy)
            Dim latest As DataRecord = facade.Search("BatchProcess", New Dictionary(Of String, String)).LastOrDefault()
            Status = If(latest Is Nothing OrElse String.IsNullOrEmpty(latest("Status")), "None", latest("Status"))
            Details = If(latest Is Nothing OrElse latest("Details") Is Nothing, New String() {}, latest("Details").Split({";"c}, StringSplitOptions.RemoveEmptyEntries))
        End Sub

#Region "Properties"
        ''' <summary>Complete, In-Progress, or None when no process has run.</summary>
        Public ReadOnly Property Status As String
        Public ReadOnly Property Details As String()
#End Region

    End Class

End Namespace
