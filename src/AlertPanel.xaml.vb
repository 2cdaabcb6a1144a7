' Animates the alert details panel when an alert box is clicked. The panel fades in over 700 ms
' while its scale grows from 1 to 1.4 on both axes with an elastic ease-in.
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Media

Partial Public Class AlertPanel

    Private Sub AlertBox_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim ac = DirectCast(sender, DependencyObject)
        If Not ac Is Nothing Then
            'Create Oveshoot Animation
            Dim da As New DoubleAnimation()
            da.From = 1
            da.To = 1.4
            da.Duration = New Duration(New TimeSpan(0, 0, 0, 0, 700))
            Dim ee As New ElasticEase()
            ee.Oscillations = 3
            ee.Springiness = 10
            ee.EasingMode = EasingMode.EaseIn
            da.EasingFunction = ee
            ' The panel's RenderTransform must already be a ScaleTransform, because this cast has
            ' no fallback for any other transform.
            Dim scaleTransform = CType(AlertDetailsPanel.RenderTransform, ScaleTransform)

            'Create Fade In Animation
            Dim fade As New DoubleAnimation(0, 1, New Duration(New TimeSpan(0, 0, 0, 0, 700)))
            AlertDetailsPanel.BeginAnimation(UIElement.OpacityProperty, fade)

            'ApplyAnimations
            scaleTransform.BeginAnimation(ScaleTransform.ScaleXProperty, da)
            ' Using one animation for both X and Y keeps the scaling uniform.
            scaleTransform.BeginAnimation(ScaleTransform.ScaleYProperty, da)
        End If
    End Sub

End Class
