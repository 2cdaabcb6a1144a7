Imports System.Windows
Imports System.ServiceModel
Imports Tormevo.Logging
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel

''' <summary>
''' Interaction logic for Application.xaml
''' </summary>

Partial Public Class Application
    Inherits System.Windows.Application

#Region "Properties"
    Public Property IsStandard As Boolean
#End Region

#Region "Methods"
    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        ErrorVM.HandleApplicationExceptions(sender, e)
    End Sub

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs)

        Try

            Me.StartupUri = New System.Uri("Common\Shell\Shell.xaml", UriKind.Relative)
            ' Space or Return toggles a check box once; a click gives it keyboard focus.
            EventManager.RegisterClassHandler(GetType(CheckBox), UIElement.PreviewKeyUpEvent, New KeyEventHandler(AddressOf ToggleButtonBase.OnPreviewKeyUp))
            EventManager.RegisterClassHandler(GetType(CheckBox), Primitives.ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf ToggleButtonBase.OnClick))

            ' These lines are needed to initialize CheckBox columns visibility in any data grid.
            ' We need to initialize at least once before creating the DatagridSearchFieldBehavior instances.
            ' Otherwise the checkbox column visibility gets reset to default false value every time we create new instance of DatagridSearchFieldBehavior.
            Dim rule As Boolean = RuntimePolicyHelper.LegacyV2RuntimeEnabledSuccessfully

            'Datagrid column visibility is initialized
            DataGridContextHelper.InitiateDataGridColumnVisibilityHelper()

            'TLS 1.2 Support 
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            ' Request bodies are sent at once rather than after waiting for a 100-Continue reply.
            Net.ServicePointManager.Expect100Continue = False

            Dim startUpViewModel As StartUpVM = New StartUpVM()
            ' Runs after the protocol settings so its service calls use TLS 1.2; an unreachable
            ' endpoint skips the file clean-up below.
            SystemConfigurationVM.LoadSystemConfigurations()
            FileStorage.DeleteFilesInUserStoreForAssemblyFiles("Tormevo")
        Catch ex As EndpointNotFoundException

            Dim logEntry As String = Tormevo.Logging.Logs.TormevoConnectionException.Log(ex, NavModules.NoModule)

            ErrorVM.DisplayException(Nothing, _
                                     logEntry, _
                                     ex)
        End Try

    End Sub

    Private Sub Application_Navigating(sender As Object, e As Navigation.NavigatingCancelEventArgs)
        If (e.NavigationMode = Navigation.NavigationMode.Back) Then
            ' Back is cancelled here and published as an event, so the navigation manager decides
            ' where it goes.
            e.Cancel = True
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

        ElseIf (e.NavigationMode = Navigation.NavigationMode.Forward) OrElse _
            (e.NavigationMode = Navigation.NavigationMode.Refresh) Then
            ' Forward and Refresh are cancelled outright; only Back gets a replacement.
            e.Cancel = True
        End If

    End Sub

    Private Sub Application_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit
        ' Cached files are also cleared at startup, so files left behind when exit does not run
        ' are removed on the next successful start.
        FileStorage.DeleteFilesInUserStoreForAssemblyFiles("Tormevo")

        If ShellPage.CurrentPage Is Nothing Then Return


    End Sub

#End Region

End Class
