Imports System.Data
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The outreach campaigns (records OutreachCampaign); choosing one opens its detail.
    ''' </summary>
    Public Class OutreachCampaignManagementVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_Campaigns As List(Of DataRecord)
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            m_Campaigns = facade.Search("OutreachCampaign", New Dictionary(Of String, String))
            SearchResults = ToDataView(m_Campaigns, "CampaignName", "OutreachType", "StartDate", "EndDate")
        End Sub

#Region "Properties"
        ''' <summary>One row a campaign, in the order of the campaigns read.</summary>
        Public ReadOnly Property SearchResults As DataView

        ''' <summary>Choosing a row opens the campaign's detail; a choice that is not a row does nothing.</summary>
        Public Property SelectedCampaign As Object
            Get
                Return Nothing
            End Get
            Set(value As Object)
                Dim row As DataRowView = TryCast(value, DataRowView)
                If row Is Nothing Then Return
                Dim campaign As DataRecord = m_Campaigns(SearchResults.Table.Rows.IndexOf(row.Row))
                NavigationManager.Navigate(New ShellNavigationPayload With {.Destination = "OutreachCampaignDetailView", .DataContext = New OutreachCampaignDetailVM(m_Facade, campaign.Id), .IsDataContextNewObject = True})
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' The activities of one outreach campaign (records OutreachCampaignActivity with its CampaignId).
    ''' </summary>
    Public Class OutreachCampaignDetailVM
        Inherits ViewModelBase

        Public Sub New(facade As DataFacadeProxy, campaignId As String)
            ActivityResults = ToDataView(facade.Search("OutreachCampaignActivity", New Dictionary(Of String, String) From {{"CampaignId", campaignId}}), "ActivityDate", "Activity", "Result")
        End Sub

        ''' <summary>One row an activity.</summary>
        Public ReadOnly Property ActivityResults As DataView

    End Class

End Namespace
