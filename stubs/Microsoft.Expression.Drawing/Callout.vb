''' Stand-in for the Blend Callout control (Microsoft.Expression.Controls): a content control drawn as a rounded
''' speech bubble (Background, BorderBrush, BorderThickness) whose tail points at AnchorPoint.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Microsoft.Expression.Controls

    ''' <summary>Shows its content in a bubble with a tail; AnchorPoint is relative to the control's size
    ''' (1, 0.5 is the middle of the right edge), and the tail is drawn when the point lies outside the bubble.</summary>
    Public Class Callout
        Inherits ContentControl

#Region "Fields"
        Public Shared ReadOnly AnchorPointProperty As DependencyProperty =
            DependencyProperty.Register("AnchorPoint", GetType(Point), GetType(Callout), New FrameworkPropertyMetadata(New Point(), FrameworkPropertyMetadataOptions.AffectsRender))

        Private Const CornerRadius As Double = 4
        Private Const TailHalfWidth As Double = 8
#End Region

#Region "Properties"
        Public Property AnchorPoint As Point
            Get
                Return DirectCast(GetValue(AnchorPointProperty), Point)
            End Get
            Set(value As Point)
                SetValue(AnchorPointProperty, value)
            End Set
        End Property
#End Region

#Region "Rendering"
        ''' <summary>Draws the bubble and its tail under the content.</summary>
        Protected Overrides Sub OnRender(drawingContext As DrawingContext)
            MyBase.OnRender(drawingContext)
            Dim w As Double = ActualWidth
            Dim h As Double = ActualHeight
            If w <= 0 OrElse h <= 0 Then Return
            Dim box As New Rect(0, 0, w, h)
            Dim shape As Geometry = New RectangleGeometry(box, CornerRadius, CornerRadius)
            Dim anchor As New Point(AnchorPoint.X * w, AnchorPoint.Y * h)
            If Not box.Contains(anchor) Then shape = New CombinedGeometry(GeometryCombineMode.Union, shape, TailGeometry(box, anchor))
            Dim thickness As Double = BorderThickness.Left
            Dim pen As Pen = If(BorderBrush IsNot Nothing AndAlso thickness > 0, New Pen(BorderBrush, thickness), Nothing)
            drawingContext.DrawGeometry(Background, pen, shape)
        End Sub

        ''' <summary>A triangle from the bubble side nearest the anchor out to the anchor.</summary>
        Private Shared Function TailGeometry(box As Rect, anchor As Point) As Geometry
            Dim cx As Double = Math.Max(box.Left + TailHalfWidth, Math.Min(box.Right - TailHalfWidth, anchor.X))
            Dim cy As Double = Math.Max(box.Top + TailHalfWidth, Math.Min(box.Bottom - TailHalfWidth, anchor.Y))
            Dim a As Point, b As Point
            Dim dx As Double = If(anchor.X < box.Left, box.Left - anchor.X, If(anchor.X > box.Right, anchor.X - box.Right, 0))
            Dim dy As Double = If(anchor.Y < box.Top, box.Top - anchor.Y, If(anchor.Y > box.Bottom, anchor.Y - box.Bottom, 0))
            If dx >= dy Then
                Dim x As Double = If(anchor.X < box.Left, box.Left + 1, box.Right - 1)
                a = New Point(x, cy - TailHalfWidth)
                b = New Point(x, cy + TailHalfWidth)
            Else
                Dim y As Double = If(anchor.Y < box.Top, box.Top + 1, box.Bottom - 1)
                a = New Point(cx - TailHalfWidth, y)
                b = New Point(cx + TailHalfWidth, y)
            End If
            Dim figure As New PathFigure(a, New PathSegment() {New LineSegment(anchor, True), New LineSegment(b, True)}, True)
            Return New PathGeometry(New PathFigure() {figure})
        End Function
#End Region

    End Class

End Namespace
