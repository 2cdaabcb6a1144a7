Imports System.Collections.ObjectModel
Imports System.Windows.Threading
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.Events

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The kind of computer the program runs on.
    ''' </summary>
    Public Enum ClientTypeEnum
        ClinicComputer
        HubComputer
        AuditReviewComputer
        MaintenanceComputer
    End Enum

    ''' <summary>
    ''' View model of the Shell page: the navigation to show, the participant folder's view model and
    ''' the floating windows.
    ''' </summary>
    Public Class Shell
        Inherits ViewModelBase

#Region "Fields"
        Private m_ShellNavigationPayload As ShellNavigationPayload
        Private ReadOnly m_FloatingWindows As New ObservableCollection(Of FloatingWindowWrapper)
        Private m_ShowValidationsInFooter As Boolean
#End Region

        Public Sub New()
            EventAggregatorservice.EventService.GetEvent(Of ShellNavigateEvent)().Subscribe(AddressOf OnShellNavigate, ThreadOption.UIThread)
        End Sub

#Region "Properties"
        ''' <summary>The dispatcher of the Shell page's thread; Nothing until the Shell page exists.</summary>
        Public Shared Property UIDispatcher As Dispatcher

        ''' <summary>The view the Shell shows; setting it makes the Shell show it.</summary>
        Public Property ShellNavigationPayload As ShellNavigationPayload
            Get
                Return m_ShellNavigationPayload
            End Get
            Set(value As ShellNavigationPayload)
                m_ShellNavigationPayload = value
                RaisePropertyChanged("ShellNavigationPayload")
            End Set
        End Property

        ''' <summary>View model of the participant folder shell, given to it when the Shell first builds it.</summary>
        Public Property ParticpantFolderShellVM As New ParticipantFolderShellVM()

        Public ReadOnly Property FloatingWindows As ObservableCollection(Of FloatingWindowWrapper)
            Get
                Return m_FloatingWindows
            End Get
        End Property

        ''' <summary>True while the Shell lists validation errors in its footer.</summary>
        Public Property ShowValidationsInFooter As Boolean
            Get
                Return m_ShowValidationsInFooter
            End Get
            Set(value As Boolean)
                m_ShowValidationsInFooter = value
                RaisePropertyChanged("ShowValidationsInFooter")
            End Set
        End Property

        ''' <summary>Stops listing validation errors in the footer (Ctrl+Alt+E with no summary open).</summary>
        Public ReadOnly Property HideValidationsInFooterCommand As New RelayCommand(Sub(parameter) ShowValidationsInFooter = False)

        ''' <summary>The view asked for by the address the program was opened with, shown after sign-in.</summary>
        Public Shared Property RequestedDestination As String
#End Region

#Region "Methods"
        Private Sub OnShellNavigate(payload As ShellNavigationPayload)
            ShellNavigationPayload = payload
        End Sub

        ''' <summary>
        ''' Keeps the page that the address asks for and shows the login; signing in then opens the page.
        ''' </summary>
        Public Sub NavigateToPhalconRequestedPage(parser As PhalconURLParser)
            RequestedDestination = parser.RequestedPage
            NavigationManager.Navigate(New ShellNavigationPayload With {.Destination = "LoginView", .DataContext = New LoginVM(), .IsDataContextNewObject = True})
        End Sub
#End Region

    End Class

End Namespace
