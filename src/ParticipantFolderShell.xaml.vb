Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel

''' <summary>
''' Hosts the participant folder's views: shows each view its view model navigates to.
''' </summary>
Partial Public Class ParticipantFolderShell
    Inherits System.Windows.Controls.UserControl

    Private ReadOnly m_AssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

    ''' <summary>The view model whose navigations this shell shows.</summary>
    Public WithEvents ViewModelDataContext As ParticipantFolderShellVM

    Private Sub ViewModelContext_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles ViewModelDataContext.PropertyChanged
        If e.PropertyName <> "ShellNavigationPayload" OrElse ViewModelDataContext.ShellNavigationPayload Is Nothing Then Return
        Dim payload As NavigationPayload = ViewModelDataContext.ShellNavigationPayload
        Dim view As System.Windows.Controls.UserControl = ViewFactory.GetView(Type.GetType(m_AssemblyName & "." & payload.Destination))
        If payload.DataContext IsNot Nothing Then view.DataContext = payload.DataContext
        ParticipantFolderMainContent.Content = view
    End Sub

End Class
