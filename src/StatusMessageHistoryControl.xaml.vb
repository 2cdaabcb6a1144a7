' Code-behind for a status history box that can be stacked with other instances of the same type
' inside one panel. Close_Click and ShowStatusHistoryBox share one Storyboard, stored in the
' control's resources under a single key. Each of them first stops, detaches and removes any
' stored storyboard before it hides the box or starts a new half-second fade-in. Gaining focus or
' a mouse press raises the instance above its same-type siblings through MakeControlTopmost.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Public Class StatusMessageHistoryControl

    Private Sub Close_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        'Hide statusbox content
        If Me.Resources.Contains("StatusBoxStoryBoard") Then
            Dim sb As Storyboard = CType(Me.FindResource("StatusBoxStoryBoard"), Storyboard)
            sb.Stop(Me)
            sb.Remove(Me)
            Me.Resources.Remove("StatusBoxStoryBoard")
        End If

        ' The storyboard is removed before this line because an animation holding Opacity would
        ' hide a local value.
        Me.Opacity = 0
    End Sub

    Private Sub StatusMessageBoxControl_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        MakeControlTopmost()
    End Sub

    Private Sub Border_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Me.Opacity = 1
        MakeControlTopmost()
        e.Handled = False
    End Sub

    Private Sub ShowStatusHistoryBox()
        If Me.Resources.Contains("StatusBoxStoryBoard") Then
            Dim sb As Storyboard = CType(Me.FindResource("StatusBoxStoryBoard"), Storyboard)
            sb.Stop(Me)
            sb.Remove(Me)
            Me.Resources.Remove("StatusBoxStoryBoard")
        End If

        Dim daA As New DoubleAnimation()
        daA.Duration = New Duration(TimeSpan.FromSeconds(0.5))
        daA.From = 0
        daA.To = 1

        Dim sb1 As New Storyboard()
        sb1.Children.Add(daA)
        Storyboard.SetTarget(daA, Me)
        Storyboard.SetTargetProperty(daA, New PropertyPath("Opacity", New Object(-1) {}))

        If Not Me.Resources.Contains("StatusBoxStoryBoard") Then
            Me.Resources.Add("StatusBoxStoryBoard", sb1)
        End If

        ' isControllable is True so that later Stop and Remove calls on Me can act on this
        ' storyboard.
        sb1.Begin(Me, True)
    End Sub

    Private Sub MakeControlTopmost()
        Dim uiePanel = TryCast(Parent, Panel)
        If uiePanel IsNot Nothing Then
            For Each uieCtrl As UIElement In uiePanel.Children
                If uieCtrl.GetType() Is Me.GetType() Then
                    If uieCtrl Is Me Then
                        'This is the active control
                        Dim intNewZIndex = uiePanel.Children.Count + 1
                        Me.SetValue(Panel.ZIndexProperty, intNewZIndex)
                    Else
                        ' With 3 children, the active box gets ZIndex 4, and a sibling left at 4
                        ' drops to 2, so only one box exceeds the count.
                        If CInt(uieCtrl.GetValue(Panel.ZIndexProperty)) > uiePanel.Children.Count Then
                            uieCtrl.SetValue(Panel.ZIndexProperty, uiePanel.Children.Count - 1)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

End Class
