Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Changes the signed-in user's password on the data server.
    ''' </summary>
    Public Class ChangePasswordVM
        Inherits ViewModelBase

#Region "Fields"
        Private m_Message As String
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            ChangePasswordCommand = New RelayCommand(AddressOf ChangePassword)
        End Sub

#Region "Properties"
        Public Property CurrentPassword As String
        Public Property NewPassword As String
        Public Property ConfirmPassword As String
        Public ReadOnly Property ChangePasswordCommand As RelayCommand

        ''' <summary>What became of the last change, or why it was refused.</summary>
        Public Property Message As String
            Get
                Return m_Message
            End Get
            Set(value As String)
                m_Message = value
                RaisePropertyChanged("Message")
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Checks the new password against its confirmation and the current one, then changes it.
        ''' </summary>
        Public Sub ChangePassword(parameter As Object)
            ' The checks run in order and the first failing one sets Message and ends the method,
            ' so the server is called only after every local check passes. For example,
            ' NewPassword "abc" with ConfirmPassword "abd" stops here at the mismatch, and the
            ' facade is never reached.
            If LoginVM.CurrentUser Is Nothing Then
                Message = "Sign in before changing the password."
            ElseIf String.IsNullOrEmpty(NewPassword) Then
                ' Both Nothing and "" are refused here, before any comparison with the other two
                ' fields.
                Message = "Enter a new password."
            ElseIf NewPassword <> ConfirmPassword Then
                Message = "The new password and its confirmation differ."
            ElseIf NewPassword = CurrentPassword Then
                Message = "The new password must differ from the current one."
            ElseIf Not m_Facade.ChangePassword(LoginVM.CurrentUser("UserName"), CurrentPassword, NewPassword) Then
                Message = "The current password is not correct."
            Else
                Message = "The password was changed."
                ' Only a success is also passed to ShowStatus; a refusal only sets Message.
                ShowStatus(Message)
            End If
        End Sub
#End Region

    End Class

End Namespace
