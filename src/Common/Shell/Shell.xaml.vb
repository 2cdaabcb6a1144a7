Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Net
Imports System.Reflection
Imports System.Security.Principal
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Web
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Tormevo.Logging
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Events.ParticipantServices
Imports Tormevo.Clinic.ViewModel.Events.Vendor
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Microsoft.Web.Administration

Public Class ShellPage
    Inherits Page

    ' Assembly name for use when creating view from it's name
    Private ReadOnly m_AssemblyName As String = Assembly.GetExecutingAssembly().GetName().Name
    ' Definition for the participant shell or the vendor shell which is used when we transfer from 
    ' something to the particpant folder
    Dim m_ParticipantShell As ParticipantFolderShell
    Dim m_VendorShell As VendorShell

    ''' <summary>
    ''' The view last shown through a navigation payload. Used to tell a reused view from a new one.
    ''' </summary>
    Dim m_LastView As UserControl

    'Previous Url for URI passing
    Private m_PreviousOfflineServer As String

    ' a dictionary of version update descriptions in reverse chronological order (newest first)
    ' key = version level, value = version update in web-page format (may include lots of HTML)
    Private m_VersionUpdates As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Number of page loads started and not yet completed. Guarded by m_Locker.
    ''' </summary>
    Private m_PageLoadingTracking As Integer = 0
    Private m_Locker As New Object

    ''' <summary>
    ''' The open floating windows, matched to their wrappers by Key.
    ''' </summary>
    Private FloatingWindows As List(Of FloatingWindow)

#Region "Fields"
    Public Shared Property CurrentPage As ShellPage

    Public Property IsInFullScreenMode As Boolean
#End Region

#Region "New Scalability Properties"
    Public Shared ReadOnly TemplatesAppliedShellEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("TemplatesAppliedShell", RoutingStrategy.Tunnel, GetType(RoutedEventHandler), GetType(ShellPage))

    Public Custom Event TemplatesAppliedShell As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            Me.AddHandler(TemplatesAppliedShellEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            Me.RemoveHandler(TemplatesAppliedShellEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

#End Region

    Public Sub New()
        InitializeComponent()

        ' Hides the navigation chrome of the browser or frame hosting this page.
        ShowsNavigationUI = False

        ' Delivered on the UI thread because the handler replaces MainContent.
        EventAggregatorservice.EventService.GetEvent(Of UnhandledExceptionEvent)().Subscribe(AddressOf OnUnhandledException, ThreadOption.UIThread)

        'Keyboard events on the Window do work to capte CTRL+M etc on the popup ScalingSlider, but cause issues with KeyUP focus events.
        AddHandler PreviewKeyDown, AddressOf OnKeyUpEvent

        EventAggregatorservice.EventService.GetEvent(Of SetNavigationModeNext)().Subscribe(AddressOf OnNavigationModeNext)
        EventAggregatorservice.EventService.GetEvent(Of SetNavigationMode)().Subscribe(AddressOf OnNavigationChanged)
        ' Captured in the constructor, so it is the dispatcher of the thread that creates the
        ' page.
        Tormevo.Clinic.ViewModel.Shell.UIDispatcher = Dispatcher.CurrentDispatcher

        FloatingWindows = New List(Of FloatingWindow)

        ' adding binding error trace listener.
        BindingErrorTraceListener.SetTrace()

    End Sub

    Public Sub InitializeShell()

    End Sub

    ''' <summary>
    ''' Counts outstanding page loads so overlapping loads share one spinner. For example, two loads
    ''' start (count 2) and the first finishes (count 1), so the spinner keeps turning until the
    ''' second finishes (count 0). The lock keeps the count consistent if PageLoading is published
    ''' from more than one thread.
    ''' </summary>
    Private Sub OnPageLoading(isLoading As Boolean)
        SyncLock (m_Locker)
            If isLoading Then
                'we are loading a new page
                m_PageLoadingTracking += 1
                ' Only the step from 0 to 1 starts the spinner. Nested loads do not set the
                ' property again.
                If m_PageLoadingTracking = 1 Then
                    ' turn on animated spinner
                    SpinnerGrid.SetValue(WaitSpinner.IsSpinningProperty, True)
                End If
            Else
                ' then we are loading is completed (thus tracking is down by 1)
                m_PageLoadingTracking -= 1
                ' A completion that arrives with no matching start would push the count below
                ' zero. Clamping it back to 0 lets the next load turn the spinner on again.
                If m_PageLoadingTracking < 1 Then
                    ' stop the animated spinner
                    SpinnerGrid.SetValue(WaitSpinner.IsSpinningProperty, False)
                    m_PageLoadingTracking = 0
                End If
            End If
        End SyncLock
    End Sub

    Public Function GetVersioningService(vdir As String) As IVersioningDataService
        Dim versioningServiceUri As String = vdir & "/VersioningDataService.svc"
        Dim versioningDS As New VersioningDataService.VersioningDataServiceClient("WSHttpBinding_IVersioningDataService", versioningServiceUri)
        Dim cb = New System.ServiceModel.Channels.CustomBinding("HttpBindingSecureTimeSkew")

        ' All endpoint and contract behavior changes must happen before CreateChannel, because the
        ' factory description cannot be changed once it is opened.
        Dim Factory = New ChannelFactory(Of IVersioningDataService)(cb, versioningDS.Endpoint.Address)
        versioningDS.Abort()
        Try
            Dim odBehaviors As System.ServiceModel.Description.ClientCredentials
            ' Exit For right after Remove is required. Continuing to enumerate a collection after
            ' changing it throws.
            For Each behavior As System.ServiceModel.Description.IEndpointBehavior In Factory.Endpoint.Behaviors
                Try
                    'Does not work, but tried it.
                    odBehaviors = DirectCast(behavior, System.ServiceModel.Description.ClientCredentials)
                    Factory.Endpoint.Behaviors.Remove(behavior)
                    Exit For
                Catch ex As Exception
                    'There are no issues if the cast to ClientCredentials does not work
                End Try
            Next
            Dim dsBase = New DataServiceBase

            'This post next line says that neither on client and/or server side can we modify endpoint behavior as above casting behavior to ClientCredentials is not working.
            'http://forums.asp.net/t/1822923.aspx/1
            Factory.Endpoint.Behaviors.Add(dsBase.GetClientCredentials(False))

            For Each op In Factory.Endpoint.Contract.Operations
                Dim dataContractBehavior As DataContractSerializerOperationBehavior = _
                  op.Behaviors.Find(Of DataContractSerializerOperationBehavior)()
                If Not dataContractBehavior Is Nothing Then
                    ' Lifts the object-graph limit on every operation so large version
                    ' dictionaries can be deserialized.
                    dataContractBehavior.MaxItemsInObjectGraph = Integer.MaxValue
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try

        Dim channel As IVersioningDataService = Factory.CreateChannel()
        AddHandler DirectCast(channel, ICommunicationObject).Closed, Sub(s, a) Factory.Abort()
        Return channel
    End Function

    ''' <summary>
    ''' Write current information
    ''' </summary>
    Private Sub ProcessInfo()

        'Track Host and Operator information
        Dim currentID As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim currentPrincipal As WindowsPrincipal = New WindowsPrincipal(currentID)
        Dim computerName As String = Environment.MachineName
        Dim groupList = currentID.Groups.Select(Function(id) id.Translate(GetType(NTAccount)).Value)

        Dim diagMessage As String = "Principal: " + currentID.Name + ControlChars.NewLine
        diagMessage += "Computer: " + computerName + ControlChars.NewLine
        diagMessage += "Is an Administrator: " + currentPrincipal.IsInRole(WindowsBuiltInRole.Administrator).ToString()
        MessageBox.Show(diagMessage, "Process Info")
    End Sub

    ''' <summary>
    ''' Returns Nothing when IIS has no site named "Default Web Site".
    ''' </summary>
    Private Function GetDefaultSite() As Site
        Dim manager As New ServerManager()
        Dim AppHostConfig = manager.Sites

        Dim ds = AppHostConfig.FirstOrDefault(Function(s) s.Name = "Default Web Site")
        Return ds

    End Function

    ''' <summary>
    ''' Checks the token of the running process, so an administrator account running without
    ''' elevation counts as not an administrator.
    ''' </summary>
    Private Function UserIsAdministrator() As Boolean
        'Track Host and Operator information
        Dim currentID As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim currentPrincipal As WindowsPrincipal = New WindowsPrincipal(currentID)
        Return currentPrincipal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function
    ''' <summary>
    ''' When we load do all of the fun stuff.
    ''' </summary>
    ''' <param name="sender">The shell</param>
    ''' <param name="e">Witty event args</param>
    Private Sub Shell_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' subscribe to display spinner when page is loading
        EventAggregatorservice.EventService.GetEvent(Of PageLoading)().Subscribe(AddressOf OnPageLoading, ThreadOption.UIThread)

        Dim newerVersionNotYetUpdated As Boolean = False
        Dim manager As New ServerManager()
        Dim ds As Site = Nothing
        Dim va As Microsoft.Web.Administration.Application = Nothing
        Dim vdir As String
        Dim vmsg As String
        Dim vcsApplicationVersion As String
        ' The local application and database versions are read for every client type. Only the
        ' client types listed below compare them with the service.
        Dim vstateApplicationVersion = DataServicesFactory.GetVersioningDataservice().GetStateApplicationVersion()
        Dim vcsdbVersions = DirectCast(Nothing, Dictionary(Of Integer, String))
        Dim vstateDatabaseVersions = DataServicesFactory.GetVersioningDataservice().GetStateDatabaseVersion()
        Dim localComputerHasBeenUpdated As Boolean = False

        ' Only hub, audit review and maintenance computers check the local IIS site for a newer
        ' version. Every other client type goes straight to the login or link page.
        Select Case DataSyncMain.ClientType
            Case (ClientTypeEnum.HubComputer), (ClientTypeEnum.AuditReviewComputer), (ClientTypeEnum.MaintenanceComputer)
                ' Find the default web site, then find the services folder to reach the versioning service.

                Dim siteCollection = manager.Sites
                ds = siteCollection.FirstOrDefault(Function(svr) svr.Name = "Default Web Site")
                If ds IsNot Nothing Then
                    'Caller and service are on the sam  ,just use a relative application path                
                    va = ds.Applications("/TormevoServices")

                    If va IsNot Nothing Then
                        vdir = "https://" + Dns.GetHostName + va.Path
                        Dim vds As IVersioningDataService = GetVersioningService(vdir)

                        Try
                            vcsApplicationVersion = vds.GetStateApplicationVersion
                            vcsdbVersions = vds.GetStateDatabaseVersion
                            ' A different count of database versions only shows a message. Whether
                            ' an update is offered depends on the application version check below.
                            If vcsdbVersions.Count <> vstateDatabaseVersions.Count Then
                                MessageBox.Show("The last database synchronization included a version update which requires a software version update to be completed before continuing. To continue with the update press OK, or cancel to abort.", "Tormevo Warning")
                            End If

                            If Not String.IsNullOrEmpty(vcsApplicationVersion) Then
                                ' Any difference in the version strings offers the update, not
                                ' only a higher service version. In the format, {0} is a line
                                ' break, {1} the service version and {2} the local version.
                                If vstateApplicationVersion <> vcsApplicationVersion Then
                                    vmsg = String.Format("A new version ({1} vs {2} of the software is available.  Database synchronization and a software update should be performed to synchronize the disconnect server and state database.  However local disconnected processing may continue until this can be performed.{0}{0}Do you want to update this Hub Computer?", vbCrLf, vcsApplicationVersion, vstateApplicationVersion)
                                    If MessageBox.Show(vmsg, "Software Update", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                                        ' The update view is shown only when the user answers Yes
                                        ' and is an administrator. Every other answer falls
                                        ' through to the login page.
                                        If UserIsAdministrator() Then
                                            newerVersionNotYetUpdated = True
                                        Else
                                            MessageBox.Show("You may not in administrator role of this computer or IE is not running as Administrator. However, you can continue to use current version of Tormevo.")
                                        End If
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                            ' Any failure while calling the versioning service ends here, and
                            ' loading continues to the login page.
                            MessageBox.Show("Current Version of Tormevo does not support automated update")
                        Finally
                            Try
                                DirectCast(vds, ICommunicationObject).Close()
                            Catch
                                DirectCast(vds, ICommunicationObject).Abort()
                            End Try
                        End Try


                    End If

                End If
        End Select
        manager.Dispose()


        ' Every branch sets the content, then CurrentPage, then UpdateLayout.
        If newerVersionNotYetUpdated Then
            MainContent.Content = New VersioningMain
            CurrentPage = Me
            UpdateLayout()
        ElseIf (BrowserInteropHelper.IsBrowserHosted AndAlso Not String.IsNullOrEmpty(BrowserInteropHelper.Source.Query)) Then
            Dim queryCollection As NameValueCollection = HttpUtility.ParseQueryString(BrowserInteropHelper.Source.Query)
            ' Query keys are matched without regard to case.
            If queryCollection.AllKeys.Any(Function(_K As String)
                                               Return _K.ToLower = "phalconrequestedpagemode"
                                           End Function) Then
                Dim parser As New PhalconURLParser(queryCollection)
                ' to validate URL is parsable and tinyURL can be retrieved so processingcan continue
                If parser.ProcessURL() Then
                    CurrentPage = Me
                    UpdateLayout()
                    ' the view must be in place before the Navigation is null
                    ' for login to be successful
                    Dim _vm = DirectCast(Me.DataContext, Tormevo.Clinic.ViewModel.Shell)
                    ' let the vm attempt to lologin and navigate to phalcon page
                    _vm.NavigateToPhalconRequestedPage(parser)
                Else
                    'everything will be handled in Parser by load login page and pop error message
                    MainContent.Content = New LoginView
                    CurrentPage = Me
                    UpdateLayout()
                End If
            Else
                MainContent.Content = New LoginView
                CurrentPage = Me
                UpdateLayout()
            End If
        Else
            'Mod 9/27/2017 - this case needs to hlog into the clinic as the default state
            MainContent.Content = New LoginView
            CurrentPage = Me
            UpdateLayout()
        End If

        'Add binding so that our shell floating windows property is in sync with FloatingWindow property on the ViewModel
        Me.AddBindingINotify(Of Tormevo.Clinic.ViewModel.Shell)(DirectCast(DataContext, Tormevo.Clinic.ViewModel.Shell), "FloatingWindows", FloatingWindowWrappersProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default)


    End Sub

    ''' <summary>
    ''' Used when the navigation supplied a new data context: it clears the dirty state and raises
    ''' the page-loaded event.
    ''' </summary>
    Private Sub ResetPageIsDirtyOnNewUserControlLoaded(sender As Object, e As RoutedEventArgs)
        ' get this page by sender
        Dim ctl = DirectCast(sender, UserControl)
        If ctl Is Nothing Then Exit Sub

        ' get the page's ViewModelBase
        Dim vmb = TryCast(ctl.DataContext, ViewModelBase)
        If vmb Is Nothing Then Exit Sub

        ' set page is dirty false
        vmb.PageIsDirty = False
        vmb.TriggerPageIsDirtyDisplay(False)

        ' rasie pageloaded event
        vmb.RaisePageLoadedEvent()

    End Sub

    ''' <summary>
    ''' Used for a reused data context: the dirty notice is shown again only when the page is still
    ''' dirty.
    ''' </summary>
    Private Sub DisplayPageIsDirtyNotificationOnNewUserControlLoaded(sender As Object, e As RoutedEventArgs)
        ' get this page by sender
        Dim ctl = DirectCast(sender, UserControl)
        If ctl Is Nothing Then Exit Sub

        ' get the page's ViewModelBase
        Dim vmb = TryCast(ctl.DataContext, ViewModelBase)
        If vmb Is Nothing Then Exit Sub

        ' if this view is not dirty status then exit
        If vmb.PageIsDirty = False Then Exit Sub

        ' keep page is dirty true and display it
        vmb.PageIsDirty = True
        vmb.TriggerPageIsDirtyDisplay(True)

    End Sub

    Private Sub OnUnhandledException(Ex As ErrorVM)
        Dim errorView As New [Error]()
        errorView.DataContext = Ex
        MainContent.Content = errorView
    End Sub

    Private Sub ViewModelContext_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles ViewModelDataContext.PropertyChanged
        If e.PropertyName <> "ShellNavigationPayload" Then Exit Sub
        If ViewModelDataContext.ShellNavigationPayload Is Nothing Then Exit Sub

        Me.Cursor = Cursors.Wait
        GlobalTimer.Clock(String.Format("ViewModelDataContext({0}) Begin", ViewModelDataContext.ShellNavigationPayload.Destination))
        Try
            If Not ViewModelDataContext.ShellNavigationPayload.Shell.HasValue Then
                ' Type.GetType with a name that is not assembly-qualified searches only this
                ' assembly and mscorlib. So Destination must be the full name without the assembly
                ' prefix: assembly "A" with destination "B.C" resolves "A.B.C". An unknown name
                ' gives Nothing.
                Dim viewType As Type = Type.GetType(m_AssemblyName & "." & ViewModelDataContext.ShellNavigationPayload.Destination)
                Dim view As UserControl = ViewFactory.GetView(viewType)

                If ViewModelDataContext.ShellNavigationPayload.DataContext IsNot Nothing Then
                    Try
                        view.DataContext = ViewModelDataContext.ShellNavigationPayload.DataContext
                    Catch dataContextEx As Exception
                    End Try

                    ' Both handlers are detached before one is attached, so repeated navigation to
                    ' the same view instance never stacks them. Removing a handler that is not
                    ' attached has no effect.
                    RemoveHandler view.Loaded, AddressOf ResetPageIsDirtyOnNewUserControlLoaded
                    RemoveHandler view.Loaded, AddressOf DisplayPageIsDirtyNotificationOnNewUserControlLoaded

                    Dim vmb As ViewModelBase = TryCast(view.DataContext, ViewModelBase)
                    If vmb IsNot Nothing Then
                        ' A different view has not entered the tree yet, so the dirty handling is
                        ' deferred to its Loaded event. The same instance is already shown and
                        ' will not raise Loaded again, so the handling is applied at once.
                        If m_LastView IsNot view Then
                            If ViewModelDataContext.ShellNavigationPayload.IsDataContextNewObject Then
                                AddHandler view.Loaded, AddressOf ResetPageIsDirtyOnNewUserControlLoaded
                            Else
                                AddHandler view.Loaded, AddressOf DisplayPageIsDirtyNotificationOnNewUserControlLoaded
                            End If
                        Else
                            If ViewModelDataContext.ShellNavigationPayload.IsDataContextNewObject Then
                                vmb.PageIsDirty = False
                                vmb.TriggerPageIsDirtyDisplay(False)
                                vmb.RaisePageLoadedEvent()
                            ElseIf vmb.PageIsDirty Then
                                vmb.PageIsDirty = True
                                vmb.TriggerPageIsDirtyDisplay(True)
                            End If
                        End If
                    End If
                End If

                m_LastView = view
                MainContent.Content = view
            ElseIf ViewModelDataContext.ShellNavigationPayload.Shell = Shells.ParticipantFolder Then
                If m_ParticipantShell Is Nothing Then
                    m_ParticipantShell = New ParticipantFolderShell()
                    If ViewModelDataContext.ParticpantFolderShellVM IsNot Nothing Then
                        m_ParticipantShell.DataContext = ViewModelDataContext.ParticpantFolderShellVM
                        m_ParticipantShell.ViewModelDataContext = ViewModelDataContext.ParticpantFolderShellVM
                    End If
                    AddLogicalChild(m_ParticipantShell)
                End If
                MainContent.Content = m_ParticipantShell

                Dim participantNavigateEvent As ParticipantFolderNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of ParticipantFolderNavigateEvent)()
                participantNavigateEvent.Publish(New NavigationPayload With {
                    .Destination = ViewModelDataContext.ShellNavigationPayload.Destination,
                    .DataContext = ViewModelDataContext.ShellNavigationPayload.DataContext,
                    .IsDataContextNewObject = ViewModelDataContext.ShellNavigationPayload.IsDataContextNewObject})
            ElseIf ViewModelDataContext.ShellNavigationPayload.Shell = Shells.Vendor Then
                If m_VendorShell Is Nothing Then
                    m_VendorShell = New VendorShell()
                    AddLogicalChild(m_VendorShell)
                End If
                MainContent.Content = m_VendorShell

                Dim vendorNavigateEvent As VendorNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of VendorNavigateEvent)()
                vendorNavigateEvent.Publish(New NavigationPayload With {
                    .Destination = ViewModelDataContext.ShellNavigationPayload.Destination,
                    .DataContext = ViewModelDataContext.ShellNavigationPayload.DataContext,
                    .IsDataContextNewObject = ViewModelDataContext.ShellNavigationPayload.IsDataContextNewObject})
            End If
        Catch ex As Exception
            Dim logId As String = Logs.TormevoUnhandledException.Log(ex, NavModules.None)
            ErrorVM.DisplayException(ex.Message, logId, ex)
            ' The spinner is stopped directly because this navigation failed.
            SpinnerGrid.SetValue(WaitSpinner.IsSpinningProperty, False)
        Finally
            ' Runs on success and on failure, so the wait cursor never stays on.
            Me.Cursor = Cursors.Arrow
            ' Ends the PageLoading(True) of the navigation once the shown view has loaded (Loaded priority).
            Dispatcher.BeginInvoke(DispatcherPriority.Loaded, New Action(Sub() EventAggregatorservice.EventService.GetEvent(Of PageLoading)().Publish(False)))
            GlobalTimer.Clock("ViewModelDataContext(" & ViewModelDataContext.ShellNavigationPayload.Destination & ") End")
        End Try
    End Sub

#Region "FloatingWindowsMethods"
    Public Shared ReadOnly FloatingWindowWrappersProperty As DependencyProperty =
        DependencyProperty.Register("FloatingWindowWrappers",
                                    GetType(ObservableCollection(Of FloatingWindowWrapper)),
                                    GetType(ShellPage),
                                    New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnFloatingWindowWrappersChanged)))

    ''' <summary>
    ''' The getter creates and stores an empty collection on first read. Storing it raises the
    ''' changed callback, which hooks the new collection.
    ''' </summary>
    Public Property FloatingWindowWrappers As ObservableCollection(Of FloatingWindowWrapper)
        Get
            If GetValue(FloatingWindowWrappersProperty) Is Nothing Then
                Dim newFwps As New ObservableCollection(Of FloatingWindowWrapper)
                SetValue(FloatingWindowWrappersProperty, newFwps)
                Return newFwps
            Else
                Return DirectCast(GetValue(FloatingWindowWrappersProperty), _
                                  ObservableCollection(Of FloatingWindowWrapper))
            End If
        End Get
        Set(value As ObservableCollection(Of FloatingWindowWrapper))
            SetValue(FloatingWindowWrappersProperty, value)
        End Set
    End Property

    Public Shared Sub OnFloatingWindowWrappersChanged( _
        ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ownerPage As ShellPage = TryCast(d, ShellPage)

        If ownerPage IsNot Nothing Then
            ownerPage.OnFloatingWindowWrappersChanged(e)
        End If
    End Sub

    ''' <summary>
    ''' Unhooks the collection it replaces, then hooks the newly assigned collection and any wrappers it already holds.
    ''' </summary>
    Public Sub OnFloatingWindowWrappersChanged(ByVal e As DependencyPropertyChangedEventArgs)
        Dim previousFloatingWindowCollection = TryCast(e.OldValue, ObservableCollection(Of FloatingWindowWrapper))
        If previousFloatingWindowCollection IsNot Nothing Then RemoveHandler previousFloatingWindowCollection.CollectionChanged, AddressOf FloatingWindowsWrapperItemChanged
        Dim newFloatingWindowCollection As ObservableCollection(Of FloatingWindowWrapper) = _
                TryCast(e.NewValue, ObservableCollection(Of FloatingWindowWrapper))
        If newFloatingWindowCollection IsNot Nothing Then
            AddHandler newFloatingWindowCollection.CollectionChanged, AddressOf FloatingWindowsWrapperItemChanged

            'Add handlers to PropertyChanged for each item already added.  Currently code should always add this binding
            'and collection is always empty 
            For Each item As FloatingWindowWrapper In newFloatingWindowCollection
                AddHandler item.FloatingWindowViewAndDataContextChangedEvent, AddressOf OnFloatingWindowViewAndDataContextChangedEvent
            Next
        End If

    End Sub

    ''' <summary>
    ''' Only Add and Remove are acted on. Add opens or updates a window, and Remove closes it.
    ''' </summary>
    Private Sub FloatingWindowsWrapperItemChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                For Each fwp As FloatingWindowWrapper In e.NewItems
                    AddHandler fwp.FloatingWindowViewAndDataContextChangedEvent, AddressOf OnFloatingWindowViewAndDataContextChangedEvent
                    AddOrUpdateDataContextInFloatingWindow(fwp)
                Next
            Case NotifyCollectionChangedAction.Remove
                For Each fwp As FloatingWindowWrapper In e.OldItems
                    RemoveHandler fwp.FloatingWindowViewAndDataContextChangedEvent, AddressOf OnFloatingWindowViewAndDataContextChangedEvent
                    RemoveFloatingWindowFromList(fwp.Key)
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Window keys must be unique. SingleOrDefault throws when two windows share a key. An existing
    ''' window with the key is reused and only given the new data context.
    ''' </summary>
    Private Sub AddOrUpdateDataContextInFloatingWindow(fwp As FloatingWindowWrapper)
        Dim fw As FloatingWindow = FloatingWindows.Where(Function(f) String.Compare(f.Key, fwp.Key) = 0).SingleOrDefault()
        ' The enhanced focus scope is turned off while a floating window is shown, so that focus
        ' handling stays out of the window.
        MainContent.SetValue(FocusHelper.IsEnhancedFocusScopeProperty, False)
        If fw IsNot Nothing Then
            fw.DataContext = fwp.DataContext
            fw.Show()
            fw.Activate()
        Else
            fw = GetNewFloatingWindow(fwp.ViewName, fwp.Key)
            ' A size of -1 means keep the window's default size.
            If fwp.Width > -1 Then fw.Width = fwp.Width
            If fwp.Height > -1 Then fw.Height = fwp.Height
            fw.DataContext = fwp.DataContext
            fw.Show()
            FloatingWindows.Add(fw)
        End If
    End Sub

    Private Sub OnFloatingWindowViewAndDataContextChangedEvent(flw As FloatingWindowWrapper)
        AddOrUpdateDataContextInFloatingWindow(flw)
    End Sub

    ''' <summary>
    ''' The view is created by name from this assembly, so it needs a parameterless constructor. Its
    ''' Closed handler keeps the wrapper collection in step with the window.
    ''' </summary>
    Private Function GetNewFloatingWindow(viewName As String, windowKey As String) As FloatingWindow
        Dim assemblyName As String = Assembly.GetExecutingAssembly().GetName().Name
        Dim viewType As Type = Type.GetType(assemblyName & "." & viewName)
        Dim view As Object = Activator.CreateInstance(viewType)
        Dim fw As New FloatingWindow()
        AddHandler fw.Closed, AddressOf OnFloatingWindowClosing
        fw.Key = windowKey
        fw.MainContent.Content = view
        Return fw
    End Function

    ''' <summary>
    ''' Removing the wrapper raises the collection's Remove action. That path drops the window from
    ''' FloatingWindows and detaches the wrapper's event. Focus-scope handling on the main content
    ''' is restored when any floating window closes.
    ''' </summary>
    Private Sub OnFloatingWindowClosing(sender As Object, e As EventArgs)
        Dim closedWindow As FloatingWindow = DirectCast(sender, FloatingWindow)
        Dim fwp As FloatingWindowWrapper = FloatingWindowWrappers.Where(Function(f) String.Compare(f.Key, closedWindow.Key, True) = 0).SingleOrDefault()
        If fwp IsNot Nothing Then FloatingWindowWrappers.Remove(fwp)
        MainContent.SetValue(FocusHelper.IsEnhancedFocusScopeProperty, True)
    End Sub

    ''' <summary>
    ''' The data context is cleared before Close so the closing view no longer reaches the old view
    ''' model.
    ''' </summary>
    Private Sub RemoveFloatingWindowFromList(windowKey As String)
        Dim fw As FloatingWindow = FloatingWindows.Where(Function(f) String.Compare(f.Key, windowKey, True) = 0).SingleOrDefault()
        If fw IsNot Nothing Then
            fw.DataContext = Nothing
            fw.Close()
            FloatingWindows.Remove(fw)
        End If
    End Sub

#End Region


#Region "ScalingMethods"
    Private Sub ScaleSlider_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' A double-click resets the scale to 1.
        DirectCast(sender, System.Windows.Controls.Slider).Value = 1
    End Sub

#End Region

#Region "FocusMethods"

    ''' <summary>
    ''' Raised after the base template is applied. It tunnels from this page down to its children.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        '' this method is being called before all the properties have been initialized
        '' an event will be fired when window is loaded
        RaiseEvent TemplatesAppliedShell(Me, New RoutedEventArgs(TemplatesAppliedShellEvent))
    End Sub

    '' This method handles traversing the focus in the direction w ant 
    Public Function NavigateToElementWithValidProperty(NavigationProperty As DependencyProperty, NavigationDirection As System.Windows.Input.FocusNavigationDirection) As Boolean
        Return NavigateToElementWithValidProperty(NavigationProperty, NavigationDirection, Nothing)

    End Function
    ''' <summary>
    ''' Moves focus one element at a time until it lands on one the current mode accepts. Conditions
    ''' returns False to skip the element, True to stop on it, or Nothing to fall back to
    ''' NavigationPropertyExists. The result is False when nothing is focused, or when it wraps back
    ''' to the start with no match. In that case it switches to Mouse mode.
    ''' </summary>
    Public Function NavigateToElementWithValidProperty(NavigationProperty As DependencyProperty, NavigationDirection As System.Windows.Input.FocusNavigationDirection,
                                                       Conditions As Func(Of UIElement, Boolean?)) As Boolean
        Dim CurrentElement As UIElement = TryCast(Keyboard.FocusedElement, UIElement)
        If CurrentElement Is Nothing Then Return False

        Dim StartHashCode As Integer = CurrentElement.GetHashCode
        Dim HashCodeList As New HashSet(Of Integer)
        Do 'traverse 
            'Break out of loop if we have already processed this element, or we have processed over 2000 elements (KEEPS PROGRAM FROM HANGING)
            If Not HashCodeList.Add(CurrentElement.GetHashCode) OrElse HashCodeList.Count > 2000 Then
                HashCodeList.Clear()
                Exit Do
            End If
            ' When focus is outside this page, Tab jumps to the first element and Shift+Tab to the
            ' last, instead of moving relative to the old element.
            If IsKeyboardFocusWithin Then
                CurrentElement.MoveFocus(New TraversalRequest(NavigationDirection))
            Else
                Select Case NavigationDirection
                    Case FocusNavigationDirection.Next 'Tab
                        MoveFocus(New TraversalRequest(System.Windows.Input.FocusNavigationDirection.First))

                    Case FocusNavigationDirection.Previous 'Tab + Shift
                        MoveFocus(New TraversalRequest(System.Windows.Input.FocusNavigationDirection.Last))
                End Select
            End If

            'Get our new Focused element
            CurrentElement = TryCast(Keyboard.FocusedElement, UIElement)
            If CurrentElement Is Nothing Then Return False

            'Check to see if we have a condition to process against that has an exception, then navigate away
            Dim NullableExceptionCondition As Boolean? = Nothing
            If Conditions IsNot Nothing Then
                NullableExceptionCondition = Conditions(CurrentElement)
            End If


            'If we have a NullableExceptionCondition and it is FALSE, then navigate again, otherwise exit
            If NullableExceptionCondition = False Then
                Continue Do
            ElseIf NullableExceptionCondition Is Nothing AndAlso Not NavigationPropertyExists(CurrentElement, NavigationProperty) Then
                'if we have looped all the way around to our original element
                'then we have no elements that we can move too, lets set the mode to mouse and return
                'This will only happen in Validation or RequiredFields mode (None would not get here)
                If CurrentElement.GetHashCode = StartHashCode Then
                    'It will move focus to the next available element before the mode change (So the entire UI has focus)
                    'then it will make the UI mouse only
                    CurrentElement.MoveFocus(New TraversalRequest(NavigationDirection))
                    SetNavigationModeEvent(NavigationModes.Mouse)
                    Return False
                End If
                Continue Do
            End If
            Exit Do
        Loop
        Return True
    End Function

    ''' <summary>
    ''' A value of Nothing detaches the Tab handler, so the ordinary WPF tab order applies again.
    ''' </summary>
    Public Property NavigationMode As DependencyProperty
        Get
            Return TryCast(Me.GetValue(NavigationModeProperty), DependencyProperty)
        End Get
        Set(value As DependencyProperty)
            Me.SetValue(NavigationModeProperty, value)
            If value Is Nothing Then
                RemoveHandler PreviewKeyDown, AddressOf OnKeyUpNavigationModeEvent
            Else
                RemoveHandler PreviewKeyDown, AddressOf OnKeyUpNavigationModeEvent
                AddHandler PreviewKeyDown, AddressOf OnKeyUpNavigationModeEvent
            End If
        End Set
    End Property
    Public Shared ReadOnly NavigationModeProperty As DependencyProperty = _
                        DependencyProperty.Register("NavigationMode", _
                   GetType(System.Windows.DependencyProperty), _
                   GetType(ShellPage))

    Private m_CurrentNavigationMode As NavigationModes
    ''' <summary>
    ''' Setting the same mode again exits early, so the focus property is not reassigned.
    ''' </summary>
    Public Property CurrentNavigationMode As NavigationModes
        Get
            Return m_CurrentNavigationMode
        End Get
        Set(value As NavigationModes)
            If m_CurrentNavigationMode = value Then Exit Property
            m_CurrentNavigationMode = value
            Select Case value
                Case NavigationModes.Mouse
                    ' no fancy focus will be used
                    ' so set the  focus mode to null
                    NavigationMode = Nothing

                Case NavigationModes.Validation
                    ' then the validation focus mode will be set
                    ' to enable tab sequence to follow 
                    ' the required fields designated by business rules
                    NavigationMode = Validation.HasErrorProperty

                Case NavigationModes.Required
                    ' then the validation focus mode will be set
                    ' to enable tab sequence to follow 
                    ' the required fields designated by business rules
                    NavigationMode = RequiredFields.IsRequiredProperty

            End Select
        End Set
    End Property

    ''' <summary>
    ''' The attached property is read as a Boolean, so NavigationProperty must be a Boolean
    ''' property. For composite controls the focused element is an inner part, so the listed
    ''' enclosing control types are checked as well.
    ''' </summary>
    Private Function NavigationPropertyExists(Element As UIElement, NavigationProperty As DependencyProperty) As Boolean

        'If there is no NavigationProperty then we are in Mouse Mode and all elements are allowed
        If NavigationProperty Is Nothing Then Return True

        'Does this element's DependencyObject have the property we are looking for, if so we are good
        If Element.GetValue(NavigationProperty) Then Return True

        'Special Cases
        '****If you add any custom controls that use other styles than just border as a UIElement, you will need to have logic to call out the property attachment location****

        'DatePicker has [Border] in [System.Windows.Controls.Primitives.DatePickerTextBox]
        If CheckParentForNavigationProperty(Of DatePicker)(Element, NavigationProperty) Then Return True

        'Combobox has [Border] in [System.Windows.Controls.Grid] in [System.Windows.Controls.Primitives.ComboBoxTemplateButton]
        If CheckParentForNavigationProperty(Of TypeAheadComboBox)(Element, NavigationProperty) Then Return True

        'CustomSlider has [Border] in [HealthO.ToolKit.Slider] in [System.Windows.Controls.Primitives.Thumb] 
        If CheckParentForNavigationProperty(Of MultiSelectSlider)(Element, NavigationProperty) Then Return True

        'ListBox has [Border] in [System.Windows.Controls.ItemsPresenter] in [System.Windows.Controls.ScrollContentPresenter]
        If CheckParentForNavigationProperty(Of ListBox)(Element, NavigationProperty) Then Return True

        'HeightControl has [Border] in [System.Windows.Controls.ComboBox] in [System.Windows.Controls.Primitives.ComboBoxTemplateButton]
        If CheckParentForNavigationProperty(Of HeightControl)(Element, NavigationProperty) Then Return True

        'WeightControl has [Border] in [System.Windows.Controls.DockPanel] in [C.R.V.HealthO_Meter.WeightControl]
        If CheckParentForNavigationProperty(Of WeightControl)(Element, NavigationProperty) Then Return True

        'SmallValueHeightControl has [Border] in [System.Windows.Controls.ComboBox] in [System.Windows.Controls.Primitives.ComboBoxTemplateButton]
        If CheckParentForNavigationProperty(Of SmallValueHeightControl)(Element, NavigationProperty) Then Return True

        'No Matches, we must not have a NavigationProperty
        Return False

    End Function

    ''' <summary>
    ''' When GetVisualParent returns Nothing, the element counts as not having the property.
    ''' </summary>
    Private Function CheckParentForNavigationProperty(Of T As Visual)(Element As Visual, NavigationProperty As DependencyProperty) As Boolean
        Dim Parent As T = Element.GetVisualParent(Of T)()
        If Parent IsNot Nothing Then
            If Parent.GetValue(NavigationProperty) Then
                Return True
            End If
        End If
        Return False
    End Function

    'these elements cause focus issues in the validation mode, so if they are present, navigate to the next element
    Private Function NavigationExceptionConditions(_Element As UIElement) As Boolean?
        If CurrentNavigationMode = NavigationModes.Required Then
            'If our new Focused element should be removed from the "tab path" because it was identified as a RemoveAllStopsFromRequired, then continue traversing elements
            If _Element.GetValue(RequiredFields.RemoveAllStopsFromRequiredProperty) Then Return False

        End If
        If TypeOf _Element Is Button Then

            'If our new Focused element should be removed from the "tab path" because of what mode it is in, then continue traversing elements
            If _Element.GetValue(RequiredFields.RemoveTabStopProperty) OrElse _
                (CurrentNavigationMode = NavigationModes.Required AndAlso _Element.GetValue(RequiredFields.RemoveTabStopFromRequiredProperty)) Then
                Return False
            End If

            If CurrentNavigationMode = NavigationModes.Validation AndAlso Not _Element.GetValue(RequiredFields.RemoveTabStopFromValidationProperty) Then
                Return True
            End If
            'we want to go to the next if our button cannot tab stop anywhere
            Return False

        End If
        'no exception condition match so pass nothing
        Return Nothing
    End Function
#End Region


#Region "SetKeyEvents"
    'Shortcut Key events for Navigation Modes
    Public Shared Sub OnKeyUpEvent(sender As Object, e As KeyEventArgs)
        If (Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift)) AndAlso
            (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)) Then

            If Keyboard.IsKeyDown(Key.T) Then
                SetNavigationModeEvent(NavigationModes.Mouse)
            ElseIf Keyboard.IsKeyDown(Key.E) Then
                SetNavigationModeEvent(NavigationModes.Validation)
            ElseIf Keyboard.IsKeyDown(Key.R) Then
                SetNavigationModeEvent(NavigationModes.Required)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Marking Tab handled stops the default tab move. The custom traversal below is then the only
    ''' one that happens.
    ''' </summary>
    Private Sub OnKeyUpNavigationModeEvent(sender As Object, e As KeyEventArgs)
        If Keyboard.IsKeyDown(Key.Tab) Then
            'handle this event so that we do not navigate to the next element, instead we will do that in the NavigateToElementWithValidProperty
            e.Handled = True
            Dim NavigationDirection As FocusNavigationDirection
            If Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Then
                NavigationDirection = FocusNavigationDirection.Previous
            Else
                NavigationDirection = FocusNavigationDirection.Next
            End If
            NavigateToElementWithValidProperty(NavigationMode, NavigationDirection, AddressOf NavigationExceptionConditions)
        End If
    End Sub


    ''' <summary>
    ''' Mode changes go through the event aggregator, so this page and every other subscriber
    ''' receive the same mode.
    ''' </summary>
    Public Shared Sub SetNavigationModeEvent(Mode As NavigationModes)
        EventAggregatorservice.EventService.GetEvent(Of SetNavigationMode)().Publish(Mode)
    End Sub


    Private Sub OnNavigationChanged(Mode As NavigationModes)
        CurrentNavigationMode = Mode
    End Sub

    ''' <summary>
    ''' Mouse always goes to Validation. Other modes step to the next numeric value of
    ''' NavigationModes.
    ''' </summary>
    Private Sub OnNavigationModeNext(IsNext As Boolean)
        If CurrentNavigationMode = NavigationModes.Mouse Then
            SetNavigationModeEvent(NavigationModes.Validation)
        Else
            SetNavigationModeEvent(CurrentNavigationMode + 1)
        End If
    End Sub
#End Region


End Class
