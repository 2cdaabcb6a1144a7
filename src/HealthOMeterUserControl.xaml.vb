' Hosts the scale's Windows Forms control inside a WPF view through WinFormsHost. If building the
' view or the scale control throws, the host instead shows a red, bold, wrapped error message in
' Border1.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports Tormevo.Clinic.ViewModel

Public Class HealthOMeterHost
    Private m_HealthOMeterWinFormUserControl As HealthOMeterWinFormUserControl

    Public Sub New()
        MyBase.New()
        Try
            InitializeComponent()
            m_HealthOMeterWinFormUserControl = New HealthOMeterWinFormUserControl
            WinFormsHost.Child = m_HealthOMeterWinFormUserControl

        Catch ex As Exception
            Dim txbErrorMessage As New TextBlock()
            txbErrorMessage.Text = StringTable.Healthometer.ErrorMessages.NoScaleInstalled
            txbErrorMessage.TextWrapping = TextWrapping.Wrap
            txbErrorMessage.Padding = New System.Windows.Thickness(10)
            txbErrorMessage.VerticalAlignment = System.Windows.VerticalAlignment.Center
            txbErrorMessage.Foreground = New SolidColorBrush(Colors.Red)
            txbErrorMessage.FontWeight = System.Windows.FontWeights.Bold
            Me.Border1.Child = txbErrorMessage
        End Try

    End Sub


    ''' <summary>
    ''' Disposing the Windows Forms control and clearing the host's child releases the scale when
    ''' the view unloads. The null check covers a constructor that failed before the control was
    ''' created.
    ''' </summary>
    Private Sub HealthOMeterUserControl_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If m_HealthOMeterWinFormUserControl IsNot Nothing Then
            m_HealthOMeterWinFormUserControl.Dispose()
        End If
        WinFormsHost.Child = Nothing
    End Sub
End Class
