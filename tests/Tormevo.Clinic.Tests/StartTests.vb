Imports System.IO
Imports System.ServiceModel
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The start: navigation from the menu to the Shell and back, error handling, and signing in.
''' </summary>
Public Class StartTests
    Implements IClassFixture(Of StandInServerFixture)

    Private ReadOnly m_Fixture As StandInServerFixture

    Public Sub New(fixture As StandInServerFixture)
        m_Fixture = fixture
        ' CurrentPage is shared static state; clearing it for each test keeps one test's page out
        ' of the next, and the assembly attribute above runs tests one at a time for the same
        ' reason.
        NavigationManager.CurrentPage = Nothing
    End Sub

    <Fact>
    Public Sub MenuNavigationReachesTheShellAndBackReturns()
        ' Shell and Menu exist before any navigation so that they receive the navigation events
        ' raised below.
        Dim shell As New Shell()
        Dim menu As New Menu()
        ' The start-page entry is found among the children of all menu groups by its destination.
        Dim startPage As MenuEntry = menu.Items.SelectMany(Function(g) g.Children).First(Function(e) e.Destination = "StartUpView")
        Dim loading As New List(Of Boolean)
        ' Each PageLoading publish is recorded. Three True values are expected: the Navigate to
        ' LoginView, the menu's navigation and Back.
        EventAggregatorservice.EventService.GetEvent(Of PageLoading)().Subscribe(AddressOf loading.Add)
        ' Start precedes the first Navigate, so LoginView becomes the page that Back later returns
        ' to.
        NavigationManager.Start()
        NavigationManager.Navigate(New ShellNavigationPayload With {.Destination = "LoginView"})

        menu.NavigateCommand.Execute(startPage)
        Assert.Equal("StartUpView", shell.ShellNavigationPayload.Destination)
        ' A menu navigation builds a new data context, while Back reuses the one of the earlier
        ' page, which is why the flag is False at the second check.
        Assert.True(shell.ShellNavigationPayload.IsDataContextNewObject)

        ' Back is requested by publishing NavigationManagerNavigateBackEvent, the same path the
        ' views take, rather than by calling NavigationManager.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
        Assert.Equal("LoginView", shell.ShellNavigationPayload.Destination)
        Assert.False(shell.ShellNavigationPayload.IsDataContextNewObject)
        ' Each navigation, Back included, turns the Shell's spinner on.
        Assert.Equal({True, True, True}, loading)
    End Sub

    <Fact>
    Public Sub MenuDefinitionGroupsViewsAndSkipsComments()
        ' Lines starting with # and blank lines are skipped. The rest are split on "|", and lines
        ' with the same first field share one group. The fifth field names the shell: "Vendor"
        ' gives Shells.Vendor and an empty field gives Nothing.
        Dim groups = Menu.LoadDefinition(New StringReader("# comment" & vbLf & "Vendors|Vendor Search|VendorSearch||Vendor" & vbLf & vbLf & "Vendors|Vendor Folder|VendorFolder|Tormevo.Clinic.ViewModel.VendorShell|"))

        Dim vendors As MenuEntry = Assert.Single(groups)
        Assert.Equal({"VendorSearch", "VendorFolder"}, vendors.Children.Select(Function(e) e.Destination))
        Assert.Equal(Shells.Vendor, vendors.Children(0).Shell)
        Assert.Null(vendors.Children(1).Shell)
    End Sub

    <Fact>
    Public Sub EveryMenuEntryNamesAViewOfSrcAndACreatableViewModel()
        ' The path climbs five directories from the test binaries to reach src, so it depends on
        ' where the build places its output.
        Dim srcDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "src")
        Dim declared As New HashSet(Of String)(StringComparer.Ordinal)
        For Each file As String In Directory.GetFiles(srcDir, "*.*", SearchOption.AllDirectories).Where(Function(f) f.EndsWith(".xaml") OrElse f.EndsWith(".vb"))
            ' Only one of the two alternatives matches each time, so the other group is empty and
            ' concatenating them yields the name: x:Class="LoginView" adds "LoginView", and "Class
            ' Menu" adds "Menu".
            For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(file), "x:Class=""(\w+)""|\bClass\s+(\w+)")
                declared.Add(m.Groups(1).Value & m.Groups(2).Value)
            Next
        Next

        ' The view models load their data in their constructors from the server at the default address, on its own data file.
        Using server As New Tormevo.ServerStandIn.StandInServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "referencedata.txt"))
            server.Start(8790)
            For Each entry As MenuEntry In New Menu().Items.SelectMany(Function(g) g.Children)
                Assert.True(declared.Contains(entry.Destination), entry.Destination & " is no class of src")
                ' An entry with an empty view-model name is checked only for its view. GetType
                ' with True throws on an unknown type name, which fails the test.
                If entry.ViewModel.Length > 0 Then Assert.NotNull(Activator.CreateInstance(GetType(Menu).Assembly.GetType(entry.ViewModel, True)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DuplicateAppointmentsFromTheMenuListsTheSignedInUsersClinicFromTheStandInsDataFile()
        Using server As New Tormevo.ServerStandIn.StandInServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "referencedata.txt"))
            server.Start(8790)
            Dim shell As New Shell()
            Dim menu As New Menu()
            ' This LoginVM has no facade passed in and signs in against the server started above
            ' with clerk/clerk, not the fixture's clerk/secret.
            Dim login As New LoginVM() With {.UserName = "clerk", .Password = "clerk"}
            login.LoginCommand.Execute(Nothing)

            menu.NavigateCommand.Execute(menu.Items.SelectMany(Function(g) g.Children).First(Function(e) e.Destination = "DuplicateAppointmentsView"))

            ' The menu navigation creates the view model and hands it to the Shell as the
            ' payload's data context; by then its constructor has already loaded the duplicates.
            Dim vm = DirectCast(shell.ShellNavigationPayload.DataContext, DuplicateAppointmentsViewModel)
            Assert.Equal({"Mia", "Mia"}, vm.DuplicateAppointments.Select(Function(a) a.CLIENT_FIRST_NAME))
            ' The clinic is the one of the user signed in above, read from the same data file.
            Assert.Equal("FULL", vm._currentClinic.clinic_category_id)
        End Using
    End Sub

    <Fact>
    Public Sub UnreachableServerIsLoggedAndShownInTheShell()
        ' No server is started in this test, so the load fails with EndpointNotFoundException;
        ' logging it returns the id that the display and log file are checked against.
        Dim thrown = Assert.Throws(Of EndpointNotFoundException)(Sub() SystemConfigurationVM.LoadSystemConfigurations())
        Dim logId As String = Tormevo.Logging.Logs.TormevoConnectionException.Log(thrown, Tormevo.Logging.NavModules.NoModule)
        Dim shown As ErrorVM = Nothing
        ' DisplayException goes through Shell.UIDispatcher, so the test thread's dispatcher is set
        ' first.
        Shell.UIDispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
        ' PublisherThread runs the handler during the publish itself, and True keeps the lambda's
        ' subscription alive, so shown is set by the time DisplayException returns.
        EventAggregatorservice.EventService.GetEvent(Of UnhandledExceptionEvent)().Subscribe(Sub(e) shown = e, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.PublisherThread, True)

        ErrorVM.DisplayException(Nothing, logId, thrown)

        Assert.Equal(thrown.Message, shown.Message)
        Assert.Contains(logId, File.ReadAllText(Tormevo.Logging.Logs.LogFilePath))
    End Sub

    <Fact>
    Public Sub LoginAcceptsAKnownUserAndOpensTheStartPage()
        Dim shell As New Shell()
        Dim menu As New Menu()
        Dim login As New LoginVM(m_Fixture.Facade) With {.UserName = "clerk", .Password = "secret"}

        ' A successful sign-in sets the shared CurrentUser, marks the menu as signed in and sends
        ' the Shell to the start page.
        login.LoginCommand.Execute(Nothing)

        Assert.True(menu.IsSignedIn)
        Assert.Equal("clerk", LoginVM.CurrentUser("UserName"))
        Assert.Equal("StartUpView", shell.ShellNavigationPayload.Destination)
    End Sub

    <Fact>
    Public Sub LoginOpensTheAddressedPageWithTheViewModelOfItsMenuEntry()
        Dim shell As New Shell()
        ' A page requested before signing in is opened after the login instead of StartUpView, and
        ' its data context is created from the view model of the matching menu entry.
        shell.NavigateToPhalconRequestedPage(New PhalconURLParser(Nothing) With {.RequestedPage = "ChangePasswordView"})
        Dim login As New LoginVM(m_Fixture.Facade) With {.UserName = "clerk", .Password = "secret"}

        login.LoginCommand.Execute(Nothing)

        Assert.Equal("ChangePasswordView", shell.ShellNavigationPayload.Destination)
        Assert.IsType(Of ChangePasswordVM)(shell.ShellNavigationPayload.DataContext)
    End Sub

    <Fact>
    Public Sub LoginRefusesAWrongPassword()
        Dim shell As New Shell()
        Dim login As New LoginVM(m_Fixture.Facade) With {.UserName = "clerk", .Password = "wrong"}

        ' A refused password only sets ErrorMessage; no navigation happens, so the Shell's payload
        ' stays Nothing.
        login.LoginCommand.Execute(Nothing)

        Assert.NotNull(login.ErrorMessage)
        Assert.Null(shell.ShellNavigationPayload)
    End Sub

End Class
