Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' View model of the scanned document list: the ScannedDocument records of the data server
    ''' (FileName, ScannedOn, Content as Base64) and the content of the one chosen, for the viewer.
    ''' </summary>
    Public Class ScannedDocumentListVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_SelectedDocument As DataRecord
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            Documents = m_Facade.Search("ScannedDocument", New Dictionary(Of String, String))
        End Sub

#Region "Properties"
        Public ReadOnly Property Documents As List(Of DataRecord)

        Public Property SelectedDocument As DataRecord
            Get
                Return m_SelectedDocument
            End Get
            Set(value As DataRecord)
                m_SelectedDocument = value
                RaisePropertyChanged("SelectedDocument")
                RaisePropertyChanged("SelectedDocumentContent")
            End Set
        End Property

        ''' <summary>The chosen document's bytes; Nothing when none is chosen or it has no content.</summary>
        Public ReadOnly Property SelectedDocumentContent As Byte()
            Get
                If m_SelectedDocument Is Nothing OrElse String.IsNullOrEmpty(m_SelectedDocument("Content")) Then Return Nothing
                Return Convert.FromBase64String(m_SelectedDocument("Content"))
            End Get
        End Property
#End Region

    End Class

End Namespace
