Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Global.Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' View model of the clinic statistics chart: the caseload-to-staff ratio of each job
    ''' category, from the server's CaseloadToStaffRatio list (code = job category, description =
    ''' ratio), as one chart series.
    ''' </summary>
    Public Class ClinicStatisticsCaseloadToStaffCharts
        Inherits ViewModelBase

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            Dim ratios As New ChartSeries With {.Title = "Caseload to staff ratio"}
            For Each item In facade.GetReferenceList("CaseloadToStaffRatio")
                ratios.Points.Add(New ChartPoint With {.Label = item.Code, .Value = Double.Parse(item.Description, Globalization.CultureInfo.InvariantCulture)})
            Next
            Series = New List(Of ChartSeries) From {ratios}
        End Sub

        ''' <summary>The chart's series; the chart draws one series per entry.</summary>
        Public ReadOnly Property Series As List(Of ChartSeries)

    End Class

    ''' <summary>One series of a chart: its title and its points in order.</summary>
    Public Class ChartSeries
        Public Property Title As String
        Public ReadOnly Property Points As New List(Of ChartPoint)
    End Class

    ''' <summary>One point of a chart series: its label and value.</summary>
    Public Class ChartPoint
        Public Property Label As String
        Public Property Value As Double
    End Class

End Namespace
