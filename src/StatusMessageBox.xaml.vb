' A WPF user control that shows status messages from its view model with a timed fade in and fade
' out. When the view model's CurrentStatusMessage changes, the handler stores the message, picks
' an icon, builds and starts a storyboard, and sets the text. When the storyboard completes, a
' MessageDisplayCompleteCommand looked up by reflection on the DataContext runs with the message,
' and the control collapses. The storyboard is kept in Resources under "StatusBoxStoryBoard" so
' that a later show, a close click or a mouse down can find and stop it. Focusing or clicking the
' control raises it above sibling status boxes in its parent panel.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.Events

Public Class StatusMessageBox

#Region "Member Variables"

    ''' <summary>
    ''' The message on display. ShowStatusBox reads its type to set the duration, and it is passed
    ''' to the completion command.
    ''' </summary>
    Private m_CurrentMessage As StatusMessageEventArgs = Nothing

#End Region

#Region "Constructor"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
#End Region

#Region "Event Handlers" ' Handles ViewModelContext.PropertyChanged


    ''' <summary>
    ''' Only CurrentStatusMessage changes are acted on. A change to Nothing leaves the current
    ''' display as it is.
    ''' </summary>
    Private Sub ViewModelContext_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles StatusMessageBoxViewModelDataContext.PropertyChanged

        If e.PropertyName = "CurrentStatusMessage" Then
            If Not StatusMessageBoxViewModelDataContext.CurrentStatusMessage Is Nothing Then
                ' Current Status Message was changed; update the display
                Me.m_CurrentMessage = Me.StatusMessageBoxViewModelDataContext.CurrentStatusMessage

                'Set Image Type
                If Me.m_CurrentMessage.StatusMessageType = StatusMessageTypeEnum.Information Then
                    ' Information gets the information icon, and every other type, Warning
                    ' included, gets the exclamation icon.
                    Me.StatusMessageIcon.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("\Tormevo.Clinic.View;component/Resources/Images/messagebox_information.png", UriKind.RelativeOrAbsolute))
                Else
                    Me.StatusMessageIcon.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("\Tormevo.Clinic.View;component/Resources/Images/messagebox_exclamation.png", UriKind.RelativeOrAbsolute))
                End If

                ' Show message
                ShowStatusBox()

                Me.StatusMessageTextBox.Text = Me.m_CurrentMessage.Message

            End If
        End If


    End Sub
#End Region
#Region " Functions"
    ''' <summary>
    ''' The box stays fully visible for 8 seconds, or 15 for Warning. For a Warning, the fade in
    ''' ends at 0.5 s, the fade out starts at 15 s and the box reaches zero opacity at 15.5 s.
    ''' </summary>
    Private Sub ShowStatusBox()
        Dim length As TimeSpan
        length = TimeSpan.FromSeconds(8)
        If (Me.m_CurrentMessage.StatusMessageType = StatusMessageTypeEnum.Warning) Then
            'Show for longer as it is important
            length = TimeSpan.FromSeconds(15)
        End If

        ' Any earlier storyboard is stopped and removed, and its Completed handler is detached so
        ' it cannot run the command for the new message. This leaves one storyboard per control in
        ' Resources.
        If Me.Resources.Contains("StatusBoxStoryBoard") Then
            ' RESET (Stop and hide)
            Dim oldStoryBoard As Storyboard = CType(Me.FindResource("StatusBoxStoryBoard"), Storyboard)
            oldStoryBoard.Stop(Me)
            RemoveHandler oldStoryBoard.Completed, AddressOf ShowMessageAnimationCompleted
            oldStoryBoard.Remove(Me)
            Me.Resources.Remove("StatusBoxStoryBoard")
        End If

        ' Fade IN animation
        Dim fadeInLayoutAnimation As New DoubleAnimation

        fadeInLayoutAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.5)) ' Seconds
        fadeInLayoutAnimation.From = 0
        fadeInLayoutAnimation.To = 1

        'Fade OUT animation
        Dim fadeOutLayoutAninmation As New DoubleAnimation
        fadeOutLayoutAninmation.BeginTime = length
        fadeOutLayoutAninmation.Duration = New Duration(TimeSpan.FromSeconds(0.5)) ' Seconds
        fadeOutLayoutAninmation.From = 1
        fadeOutLayoutAninmation.To = 0


        ' Both animations drive Opacity, fading in first and then out, at the BeginTime offset.
        Dim sb As New Storyboard
        sb.Children.Add(fadeInLayoutAnimation)
        sb.Children.Add(fadeOutLayoutAninmation)
        Storyboard.SetTarget(fadeInLayoutAnimation, Me)
        Storyboard.SetTargetProperty(fadeInLayoutAnimation, New PropertyPath("Opacity"))

        Storyboard.SetTargetProperty(fadeOutLayoutAninmation, New PropertyPath("Opacity"))

        ' Completed fires after the fade out ends, at length plus 0.5 seconds.
        AddHandler sb.Completed, AddressOf ShowMessageAnimationCompleted

        If Not Me.Resources.Contains("StatusBoxStoryBoard") Then
            Me.Resources.Add("StatusBoxStoryBoard", sb)
        End If

        Me.Visibility = Windows.Visibility.Visible
        ' isControllable is True so the later Stop(Me) and Remove(Me) calls can act on this
        ' storyboard.
        sb.Begin(Me, True)

    End Sub
#End Region

#Region "Event Handlers" ' Close, GotFocus, GetCommand, MakeControlTopMost
    ''' <summary>
    ''' The command is looked up on every completion, so a DataContext without that property only
    ''' collapses the box.
    ''' </summary>
    Private Sub ShowMessageAnimationCompleted(sender As Object, e As EventArgs)

        Dim command As System.Windows.Input.ICommand = GetCommand(Me.DataContext, "MessageDisplayCompleteCommand")
        If Not command Is Nothing Then
            command.Execute(Me.m_CurrentMessage)
        End If

        'Collapse Message Box after delay
        Me.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Close hides the box at once and never runs the completion command.
    ''' </summary>
    Private Sub Close_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.Resources.Contains("StatusBoxStoryBoard") Then
            ' RESET (Stop and hide)
            Dim oldStoryBoard As Storyboard = CType(Me.FindResource("StatusBoxStoryBoard"), Storyboard)
            oldStoryBoard.Stop(Me)
            oldStoryBoard.Remove(Me)
            Me.Resources.Remove("StatusBoxStoryBoard")
        End If
        Me.Opacity = 0
        Me.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub StatusMessageBoxControl_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        MakeControlTopmost()
    End Sub

    ''' <summary>
    ''' The storyboard is stopped but kept in Resources, so the message stays at full opacity until
    ''' it is closed or replaced. Handled stays False so the event keeps routing.
    ''' </summary>
    Private Sub Border_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Kill animation if timer is runnning
        If Me.Resources.Contains("StatusBoxStoryBoard") Then
            ' STOP
            Dim oldStoryBoard As Storyboard = CType(Me.FindResource("StatusBoxStoryBoard"), Storyboard)
            oldStoryBoard.Stop(Me)
        End If
        Me.Opacity = 1
        MakeControlTopmost()
        e.Handled = False

    End Sub
    ''' <summary>
    ''' A public property is looked up by name. The result is Nothing if the property is absent or
    ''' its value is not an ICommand. dataContext must not be Nothing.
    ''' </summary>
    Private Function GetCommand(ByVal dataContext As Object, ByVal commandName As String) As System.Windows.Input.ICommand

        Dim command As System.Windows.Input.ICommand

        Dim propertyInfo As System.Reflection.PropertyInfo = dataContext.GetType().GetProperty(commandName)

        If Not propertyInfo Is Nothing Then
            command = TryCast(propertyInfo.GetValue(dataContext, Nothing), System.Windows.Input.ICommand)

            If Not command Is Nothing Then
                Return command
            End If
        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Only siblings of this control's type are changed. With 4 children, this box gets ZIndex 5.
    ''' Another status box at ZIndex 5 drops to 3, so this box ends up highest among the status
    ''' boxes.
    ''' </summary>
    Private Sub MakeControlTopmost()

        Dim parentPanel As System.Windows.Controls.Panel = TryCast(Me.Parent, System.Windows.Controls.Panel)

        If Not parentPanel Is Nothing Then

            For Each control As System.Windows.UIElement In parentPanel.Children
                If control.GetType() Is Me.GetType() Then
                    If control Is Me Then
                        Me.SetValue(System.Windows.Controls.Panel.ZIndexProperty, parentPanel.Children.Count + 1)
                    Else
                        Dim zIndexVal As Int32 = CType(control.GetValue(System.Windows.Controls.Panel.ZIndexProperty), Int32)
                        If zIndexVal > parentPanel.Children.Count Then
                            control.SetValue(System.Windows.Controls.Panel.ZIndexProperty, parentPanel.Children.Count - 1)
                        End If
                    End If
                End If
            Next
        End If

    End Sub
#End Region

End Class
