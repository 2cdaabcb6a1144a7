Imports System.Collections.ObjectModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The asset templates, one tab per asset group; the tabs stay hidden while they load.
    ''' </summary>
    Public Class AssetTemplateManagementViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_IsBusy As Boolean
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            Load()
        End Sub

#Region "Properties"
        ''' <summary>True while the groups load.</summary>
        Public Property IsBusy As Boolean
            Get
                Return m_IsBusy
            End Get
            Set(value As Boolean)
                m_IsBusy = value
                RaisePropertyChanged("IsBusy")
            End Set
        End Property

        ''' <summary>The asset groups with their stored templates.</summary>
        Public ReadOnly Property AssetGroups As New ObservableCollection(Of AssetGroup)
#End Region

#Region "Methods"
        ''' <summary>Reads the asset groups and the templates stored for each.</summary>
        Public Sub Load()
            IsBusy = True
            Try
                AssetGroups.Clear()
                For Each group As ReferenceItem In m_Facade.GetReferenceList("AssetGroup")
                    AssetGroups.Add(New AssetGroup With {.GroupCode = group.Code, .GroupLabel = group.Description, .Templates = m_Facade.Search("AssetTemplate", Criteria("GroupCode", group.Code))})
                Next
            Finally
                IsBusy = False
            End Try
        End Sub
#End Region

    End Class

    ''' <summary>An asset group shown as a tab.</summary>
    Public Class AssetGroup
        Public Property GroupCode As String
        Public Property GroupLabel As String
        Public Property Templates As List(Of DataRecord)
    End Class

End Namespace
