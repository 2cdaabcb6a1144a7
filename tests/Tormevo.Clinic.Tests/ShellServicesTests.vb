Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Xunit

''' <summary>
''' The Shell's services on the view-model side: status messages, floating windows, validation
''' errors and changing the password.
''' </summary>
Public Class ShellServicesTests
    Implements IClassFixture(Of StandInServerFixture)

    Private ReadOnly m_Fixture As StandInServerFixture

    Public Sub New(fixture As StandInServerFixture)
        m_Fixture = fixture
    End Sub

    <Fact>
    Public Sub StatusMessagesWaitTheirTurnAndAllReachTheHistory()
        ' Both view models are built before anything is published, because the assertions rely on
        ' each of them receiving the two messages.
        Dim box As New StatusMessageBoxViewModel()
        Dim history As New StatusMessageHistoryViewModel()
        Dim statusEvent = EventAggregatorservice.EventService.GetEvent(Of StatusMessageEvent)()

        statusEvent.Publish(New StatusMessageEventArgs With {.Message = "Saved"})
        ' The second message does not replace the first: it waits while "Saved" is still the
        ' current message.
        statusEvent.Publish(New StatusMessageEventArgs With {.Message = "Printed", .StatusMessageType = StatusMessageTypeEnum.Warning})
        Assert.Equal("Saved", box.CurrentStatusMessage.Message)

        ' Executing the completion command with the current message ends its display and brings
        ' the next queued one forward; once the queue is empty, CurrentStatusMessage becomes
        ' Nothing.
        box.MessageDisplayCompleteCommand.Execute(box.CurrentStatusMessage)
        Assert.Equal("Printed", box.CurrentStatusMessage.Message)
        box.MessageDisplayCompleteCommand.Execute(box.CurrentStatusMessage)
        Assert.Null(box.CurrentStatusMessage)
        ' The history lists the newest first: "Printed" was published after "Saved" yet comes
        ' first, and both reach it whether or not they were shown yet.
        Assert.Equal({"Printed", "Saved"}, history.Messages.Select(Function(m) m.Message))
    End Sub

    <Fact>
    Public Sub FloatingWindowWrapperTellsTheShellWhenItsViewOrDataContextChanges()
        Dim wrapper As New FloatingWindowWrapper With {.Key = "debug"}
        Dim changed As New List(Of FloatingWindowWrapper)
        ' Setting either ViewName or DataContext raises the event once, with the wrapper itself as
        ' argument, hence two entries for the two sets.
        AddHandler wrapper.FloatingWindowViewAndDataContextChangedEvent, Sub(w) changed.Add(w)

        wrapper.ViewName = "DebugWindow"
        wrapper.DataContext = "errors"

        Assert.Equal(2, changed.Count)
        Assert.All(changed, Sub(w) Assert.Same(wrapper, w))
    End Sub

    <Fact>
    Public Sub ValidationErrorsAreKeptPerProperty()
        Dim viewModel As New ErrorVM()
        ' Errors are stored by property name, so clearing "Weight" removes only its message, and
        ' ValidationErrors yields the texts of what is left.
        viewModel.AddValidationError("Weight", New FormatException("Weight is not a number."))
        viewModel.AddValidationError("Height", New FormatException("Height is not a number."))

        viewModel.ClearValidationErrors("Weight")

        Assert.Equal({"Height is not a number."}, viewModel.ValidationErrors)
    End Sub

    <Fact>
    Public Sub ChangePasswordChecksTheRulesThenChangesTheSignIn()
        ' CurrentUser is shared state; it is set before the view model is built so the change
        ' applies to the clerk's sign-in on the fixture's server.
        LoginVM.CurrentUser = m_Fixture.Facade.SignIn("clerk", "secret")
        Dim changePassword As New ChangePasswordVM(m_Fixture.Facade) With {.CurrentPassword = "secret", .NewPassword = "fresh", .ConfirmPassword = "fresj"}

        ' "fresh" and "fresj" differ, so the command refuses, and the old password still signs in.
        changePassword.ChangePasswordCommand.Execute(Nothing)
        Assert.Equal("The new password and its confirmation differ.", changePassword.Message)
        Assert.NotNull(m_Fixture.Facade.SignIn("clerk", "secret"))

        changePassword.ConfirmPassword = "fresh"
        changePassword.ChangePasswordCommand.Execute(Nothing)
        Assert.Equal("The password was changed.", changePassword.Message)
        Assert.NotNull(m_Fixture.Facade.SignIn("clerk", "fresh"))

        ' The change has taken effect on the server, so "secret" is no longer the current password
        ' and this attempt is refused.
        changePassword.CurrentPassword = "secret"
        changePassword.NewPassword = "other"
        changePassword.ConfirmPassword = "other"
        changePassword.ChangePasswordCommand.Execute(Nothing)
        Assert.Equal("The current password is not correct.", changePassword.Message)
    End Sub

End Class
