Option Strict On
Imports System.ServiceModel
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ChangePasswordView
    Inherits ViewBase

#Region "Command Handlers"

    ''' <summary>
    ''' Called from command handler to set the current password.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub CurrentPasswordChangedHandler( _
        ByVal sender As System.Object, ByVal args As System.Windows.RoutedEventArgs)
        ' All three boxes share UpdatePassword, which chooses the view model property by control
        ' name.
        UpdatePassword(args)
    End Sub

    ''' <summary>
    ''' Called from command handler to set the new password.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub NewPasswordChangedHandler( _
        ByVal sender As System.Object, ByVal args As System.Windows.RoutedEventArgs)
        UpdatePassword(args)
    End Sub

    ''' <summary>
    ''' Called from command handler to set the confirm password field.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub ConfirmPasswordChangedHandler( _
        ByVal sender As System.Object, ByVal args As System.Windows.RoutedEventArgs)
        UpdatePassword(args)
    End Sub

    ''' <summary>
    ''' In order to update the source (view model) we need to call
    ''' a function in the VM to assign the password to perform some basic
    ''' decisions on value setting (null or string.empty don't allow 
    ''' setting of empty pass, etc). Filters the default password field
    ''' back into the view model since the pw box is obfuscated for default.
    ''' </summary>
    ''' <param name="Args"></param>
    ''' <remarks></remarks>
    Private Sub UpdatePassword(ByVal Args As System.Windows.RoutedEventArgs)
        ' Args.Source, not sender, identifies the box; a source that is not a PasswordBox is
        ' ignored.
        Dim PassBox As PasswordBox = TryCast(Args.Source, PasswordBox)
        If PassBox Is Nothing Then
            Exit Sub
        Else
            ' CType throws if DataContext is another type; only a null DataContext is tolerated.
            Dim VM As ViewModel.ChangePasswordVM = CType(Me.DataContext, ViewModel.ChangePasswordVM)
            If VM Is Nothing Then
                Exit Sub
            Else
                Dim strTemp As String = String.Empty
                ' The view model never receives Nothing: an empty box sends String.Empty.
                If PassBox.Password = String.Empty Then
                    PassBox.Password = Nothing
                ElseIf PassBox.Password IsNot Nothing Then
                    strTemp = PassBox.Password
                End If

                ' These cases must match the x:Name values in the XAML. A renamed box silently
                ' stops updating its field.
                Select Case PassBox.Name
                    Case "CurrentPass"
                        VM.CurrentPassword = strTemp
                    Case "NewPass"
                        VM.NewPassword = strTemp
                    Case "ConfirmPass"
                        VM.ConfirmPassword = strTemp
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clear out the password controls on change of context (new user logged on)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ChangePasswordView_DataContextChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        CurrentPass.Password = Nothing
        NewPass.Password = Nothing
        ConfirmPass.Password = Nothing
    End Sub

    ''' <summary>
    ''' EventHandler to open StaffPortal in Internet Explorer instead of browser set as default.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Hyperlink_RequestNavigate(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        ' Only a Hyperlink sender is handled; otherwise the event is left unhandled.
        Dim link As Documents.Hyperlink = TryCast(sender, Documents.Hyperlink)
        If Not link Is Nothing Then
            Dim browser As New LaunchBrowser
            browser.OpenIEWindow(link.NavigateUri.ToString)
            ' Marked handled so the link opens only through OpenIEWindow.
            e.Handled = True
        End If
    End Sub

#End Region

End Class
