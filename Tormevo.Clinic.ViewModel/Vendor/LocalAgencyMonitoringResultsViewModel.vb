Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' LocalAgencyMonitoringResultsView: the monitoring tasks of the local agencies with their
    ''' region and agency named from the reference lists, the latest start first.
    ''' </summary>
    Public Class LocalAgencyMonitoringResultsViewModel
        Inherits VendorViewModelBase

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            Dim regions As List(Of ReferenceItem) = m_Facade.GetReferenceList("Region")
            Dim agencies As List(Of ReferenceItem) = m_Facade.GetReferenceList("LocalAgency")
            LocalAgencyMonitoringTaskList = m_Facade.Search("LocalAgencyMonitoringTask", New Dictionary(Of String, String)).
                OrderByDescending(Function(r) r("StartOn")).
                Select(Function(r) New MonitoringTask With {
                    .MonitoringTasks_ID = r.Id, .RegionNameAndId = NameAndId(regions, r("Region")), .AgencyNameAndId = NameAndId(agencies, r("LocalAgency")),
                    .StartOn = r("StartOn"), .EndOn = r("EndOn"), .Contact_ID = r("Contact"), .TaskStatus = r("Status"), .StatusDetails = r("StatusDetails")}).ToList()
        End Sub

        Public ReadOnly Property LocalAgencyMonitoringTaskList As List(Of MonitoringTask)

        ''' <summary>The title sits at the top of its row (VerticalAlignment by name).</summary>
        Public ReadOnly Property MonitoringVerticalAlignment As String
            Get
                Return "Top"
            End Get
        End Property

        ''' <summary>"Name (id)" of the code in the list, or the code alone when the list lacks it.</summary>
        Private Shared Function NameAndId(list As List(Of ReferenceItem), code As String) As String
            Dim item As ReferenceItem = list.FirstOrDefault(Function(i) i.Code = code)
            Return If(item Is Nothing, code, String.Format("{0} ({1})", item.Description, code))
        End Function

    End Class

    ''' <summary>A row of the monitoring task grid.</summary>
    Public Class MonitoringTask
        Public Property MonitoringTasks_ID As String
        Public Property RegionNameAndId As String
        Public Property AgencyNameAndId As String
        Public Property StartOn As String
        Public Property EndOn As String
        Public Property Contact_ID As String
        Public Property TaskStatus As String
        Public Property StatusDetails As String
    End Class

End Namespace
