Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Windows.Controls
Imports System.Windows.Threading

Partial Public Class LoginView
    Inherits ViewBase

#Region "Command Handlers"

    ''' <summary>
    ''' Called from command handler to set the password.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks>We don't really need this step. We could just make a converter that accepts a passwordbox control
    ''' but I didn't want to go down that path.</remarks>
    Private Sub PasswordChangedHandler( _
        ByVal sender As System.Object, ByVal args As System.Windows.RoutedEventArgs)

        ' This handler assumes a LoginVM is set. CType throws on another type, and a null
        ' DataContext fails on the next line.
        Dim viewmodel As ViewModel.LoginVM = CType(Me.DataContext, ViewModel.LoginVM)
        viewmodel.Password = CType(args.Source, PasswordBox).Password
    End Sub

    ''' <summary>
    ''' Purpose of this is to clear the password box and the view cache when the login view is loaded.
    ''' </summary>
    Private Sub LoginView_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Loaded is raised each time the view re-enters the visual tree, so every return to login
        ' starts with a blank password.
        ctlPassword.Password = Nothing
        Cache.ClearViewCache()
    End Sub

#End Region

End Class
