Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Signs the user in through the data server and opens the first page.
    ''' </summary>
    Public Class LoginVM
        Inherits ViewModelBase

#Region "Fields"
        Private m_ErrorMessage As String
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            LoginCommand = New RelayCommand(AddressOf Login)
        End Sub

#Region "Properties"
        ''' <summary>The user signed in now; Nothing before sign-in.</summary>
        Public Shared Property CurrentUser As DataRecord

        Public Property UserName As String
        Public Property Password As String
        Public ReadOnly Property LoginCommand As RelayCommand

        ''' <summary>Why the last sign-in failed.</summary>
        Public Property ErrorMessage As String
            Get
                Return m_ErrorMessage
            End Get
            Set(value As String)
                m_ErrorMessage = value
                RaisePropertyChanged("ErrorMessage")
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Signs in; on success tells the menu and opens the page the address asked for, or the start page,
        ''' as the menu opens its entry (with its view model and shell).
        ''' </summary>
        Public Sub Login(parameter As Object)
            Dim user As DataRecord = m_Facade.SignIn(UserName, Password)
            If user Is Nothing Then
                ErrorMessage = "The user name or password is not correct."
                Return
            End If
            ErrorMessage = Nothing
            CurrentUser = user
            EventAggregatorservice.EventService.GetEvent(Of UserSignedInEvent)().Publish(user)
            Dim destination As String = If(Shell.RequestedDestination, "StartUpView")
            Shell.RequestedDestination = Nothing
            Menu.Navigate(Menu.FindEntry(destination))
        End Sub

        ''' <summary>True when the signed-in user holds one of the roles (the user's Roles field lists them, separated by ";").</summary>
        Public Shared Function CurrentUserHasRole(ParamArray roles As String()) As Boolean
            If CurrentUser Is Nothing Then Return False
            Return If(CurrentUser("Roles"), "").Split(";"c).Any(Function(r) roles.Contains(r.Trim()))
        End Function
#End Region

    End Class

End Namespace
