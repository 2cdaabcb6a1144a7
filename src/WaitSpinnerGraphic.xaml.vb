' Render size changes get only the base class's default handling here.
Imports System.Windows

Public Class WaitSpinnerGraphic

    Protected Overrides Sub OnRenderSizeChanged(sizeInfo As SizeChangedInfo)
        MyBase.OnRenderSizeChanged(sizeInfo)

    End Sub

End Class
