Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' View model of the UPC search: a UPC typed or scanned with the barcode scanner finds the UPC
    ''' records of the data server.
    ''' </summary>
    Public Class UPCSearchCriteriaVM
        Inherits ViewModelBase

#Region "Fields"
        ''' <summary>
        ''' Looks up UPC records on the data server by a code that the user types or the barcode
        ''' scanner reports. A scan arrives as BarcodeScannedEvent, replaces UPC and runs the same
        ''' Search that SearchCommand runs, so Results holds the records of the most recent search
        ''' from either source.
        ''' </summary>
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_UPC As String
        Private m_Results As List(Of DataRecord)
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            SearchCommand = New RelayCommand(AddressOf Search)
            ' ThreadOption.UIThread delivers each scan on the UI thread, so the change
            ' notifications that OnBarcodeScanned raises reach the bindings on the thread that
            ' owns them.
            EventAggregatorservice.EventService.GetEvent(Of BarcodeScannedEvent)().Subscribe(AddressOf OnBarcodeScanned, ThreadOption.UIThread)
        End Sub

#Region "Properties"
        Public ReadOnly Property SearchCommand As RelayCommand

        Public Property UPC As String
            Get
                Return m_UPC
            End Get
            Set(value As String)
                m_UPC = value
                RaisePropertyChanged("UPC")
            End Set
        End Property

        Public Property Results As List(Of DataRecord)
            Get
                Return m_Results
            End Get
            Set(value As List(Of DataRecord))
                m_Results = value
                RaisePropertyChanged("Results")
            End Set
        End Property
#End Region

#Region "Methods"
        Public Sub Search(parameter As Object)
            ' A Nothing UPC becomes an empty string and surrounding spaces are dropped, so " 0123
            ' " searches for "0123".
            Results = m_Facade.Search("UPC", New Dictionary(Of String, String) From {{"UPC", If(UPC, String.Empty).Trim()}})
        End Sub

        ''' <summary>A scanned barcode becomes the UPC searched for.</summary>
        Private Sub OnBarcodeScanned(scan As BarcodeScanEventArgs)
            UPC = scan.Label
            ' Search ignores its parameter, so Nothing is enough here.
            Search(Nothing)
        End Sub
#End Region

    End Class

End Namespace
