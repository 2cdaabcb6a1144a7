Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The state of the latest batch process (entity BatchProcess): its status, Complete or
    ''' In-Progress, and the steps it reported.
    ''' </summary>
    Public Class SingleProcessDetailVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            RefreshCommand = New RelayCommand(AddressOf Refresh)
            Refresh(Nothing)
        End Sub

#Region "Properties"
        ''' <summary>Complete, In-Progress, or None when no process has run.</summary>
        Public Property Status As String
        ''' <summary>The steps of the process, in order.</summary>
        Public Property Details As List(Of String)
        Public ReadOnly Property RefreshCommand As RelayCommand
#End Region

#Region "Methods"
        ''' <summary>Reads the latest process again; its steps are kept separated by ; in Details.</summary>
        Public Sub Refresh(parameter As Object)
            Dim latest As DataRecord = m_Facade.Search("BatchProcess", New Dictionary(Of String, String)).LastOrDefault()
            Status = If(latest Is Nothing OrElse String.IsNullOrEmpty(latest("Status")), "None", latest("Status"))
            Details = If(latest Is Nothing OrElse latest("Details") Is Nothing, New List(Of String),
                         latest("Details").Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s.Length > 0).ToList())
            RaisePropertyChanged()
        End Sub
#End Region

    End Class

End Namespace
