' Switches a wait indicator between a 3D spinner and a smaller indicator as its rendered size
' changes.
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class WaitSpinnerGraphic3d


    Protected Overrides Sub OnRenderSizeChanged(ByVal sizeInfo As SizeChangedInfo)
        MyBase.OnRenderSizeChanged(sizeInfo)
        Dim StartStoryBoard = TryCast(AdornerBorder.FindResource("StartWaitCursor"), Storyboard)

        'Toggle the Storyboard on and off in response to this change, it might be too small
        If StartStoryBoard IsNot Nothing Then
            ' Below 30 in either dimension (for example 100 by 20), the animation stops and only
            ' the small indicator shows.
            If sizeInfo.NewSize.Height < 30 Or sizeInfo.NewSize.Width < 30 Then
                StartStoryBoard.Stop()
                Spinner3dViewBox.Visibility = Visibility.Hidden
                SmallLoadingIndicator.Visibility = Visibility.Visible
            Else
                ' Stopping before Begin restarts the storyboard from the beginning on every
                ' resize.
                StartStoryBoard.Stop()
                StartStoryBoard.Begin()
                Spinner3dViewBox.Visibility = Visibility.Visible
                SmallLoadingIndicator.Visibility = Visibility.Hidden
            End If
        End If
    End Sub

End Class
