Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Base of the vendor screens' view models: the data facade they load and save through,
    ''' the signed-in user's vendor permissions and going back from a popup.
    ''' </summary>
    Public MustInherit Class VendorViewModelBase
        Inherits ViewModelBase

#Region "Fields"
        Protected ReadOnly m_Facade As DataFacadeProxy
#End Region

        ''' <summary>Uses the given facade, or the program's when it is Nothing.</summary>
        Protected Sub New(facade As DataFacadeProxy)
            m_Facade = If(facade, DataServicesFactory.GetDataFacade())
        End Sub

#Region "Methods"
        ''' <summary>Closes a popup shown in the vendor shell by going back to the view before it.</summary>
        Protected Shared Sub NavigateBack()
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End Sub

        ''' <summary>True when the signed-in user may change vendor data (Administrator or VendorManager).</summary>
        Protected Shared Function UserCanEditVendors() As Boolean
            Return LoginVM.CurrentUserHasRole("Administrator", "VendorManager")
        End Function

        ''' <summary>The first record of the entity matching the criteria (name/value pairs), or Nothing.</summary>
        Protected Function FindFirst(entity As String, ParamArray criteria As String()) As DataRecord
            Return m_Facade.Search(entity, AppointmentScreens.Criteria(criteria)).FirstOrDefault()
        End Function

        ''' <summary>The named reference list as ListItemID/ListItem pairs for the vendor combo boxes.</summary>
        Protected Function ToListItems(listName As String) As List(Of VendorListItem)
            Return m_Facade.GetReferenceList(listName).Select(Function(r) New VendorListItem With {.ListItemID = r.Code, .ListItem = r.Description}).ToList()
        End Function

        ''' <summary>Shows the view in the vendor shell with this view model as its data context.</summary>
        Protected Sub ShowView(viewName As String)
            NavigationManager.Navigate(New ShellNavigationPayload With {.Destination = viewName, .DataContext = Me, .IsDataContextNewObject = True, .Shell = Shells.Vendor})
        End Sub
#End Region

    End Class

    ''' <summary>An entry of a reference list as the vendor combo boxes show it (ValueMemberPath ListItemID, DisplayMemberPath ListItem).</summary>
    Public Class VendorListItem
        Public Property ListItemID As String
        Public Property ListItem As String
    End Class

End Namespace
