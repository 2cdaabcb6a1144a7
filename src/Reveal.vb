''' <summary>
''' Shows a share of its content, from 0 (nothing) to 1 (all), given by RevealState. The part of
''' the content next to Edge shows first, at that side of the panel; the rest is clipped.
''' </summary>
Public Class Reveal
    Inherits ContentControl

#Region "Fields"
    Private m_ShownRect As Rect
#End Region

#Region "Dependency Properties"
    Public Shared ReadOnly EdgeProperty As DependencyProperty = DependencyProperty.Register("Edge", GetType(Dock), GetType(Reveal), New FrameworkPropertyMetadata(Dock.Right, FrameworkPropertyMetadataOptions.AffectsArrange))
    Public Shared ReadOnly RevealStateProperty As DependencyProperty = DependencyProperty.Register("RevealState", GetType(Double), GetType(Reveal), New FrameworkPropertyMetadata(1.0, FrameworkPropertyMetadataOptions.AffectsMeasure Or FrameworkPropertyMetadataOptions.AffectsArrange))

    ''' <summary>The side the content comes out from.</summary>
    Public Property Edge As Dock
        Get
            Return CType(GetValue(EdgeProperty), Dock)
        End Get
        Set(value As Dock)
            SetValue(EdgeProperty, value)
        End Set
    End Property

    ''' <summary>The share of the content shown, 0 to 1.</summary>
    Public Property RevealState As Double
        Get
            Return CDbl(GetValue(RevealStateProperty))
        End Get
        Set(value As Double)
            SetValue(RevealStateProperty, value)
        End Set
    End Property
#End Region

#Region "Layout"
    Public Sub New()
        ClipToBounds = True
    End Sub

    Private ReadOnly Property Share As Double
        Get
            Return Math.Max(0.0, Math.Min(1.0, RevealState))
        End Get
    End Property

    Private ReadOnly Property IsHorizontal As Boolean
        Get
            Return Edge = Dock.Left OrElse Edge = Dock.Right
        End Get
    End Property

    Protected Overrides Function MeasureOverride(constraint As Size) As Size
        Dim full As Size = MyBase.MeasureOverride(constraint)
        If IsHorizontal Then Return New Size(full.Width * Share, full.Height)
        Return New Size(full.Width, full.Height * Share)
    End Function

    Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
        If VisualChildrenCount > 0 Then
            Dim child As UIElement = TryCast(GetVisualChild(0), UIElement)
            Dim width As Double = If(IsHorizontal, Math.Max(child.DesiredSize.Width, arrangeBounds.Width * Share), arrangeBounds.Width)
            Dim height As Double = If(IsHorizontal, arrangeBounds.Height, Math.Max(child.DesiredSize.Height, arrangeBounds.Height * Share))
            Dim shownWidth As Double = If(IsHorizontal, width * Share, width)
            Dim shownHeight As Double = If(IsHorizontal, height, height * Share)
            ' The content keeps its full size; its edge side lines up with the panel's edge side.
            Dim x As Double = If(Edge = Dock.Right, arrangeBounds.Width - width, 0.0)
            Dim y As Double = If(Edge = Dock.Bottom, arrangeBounds.Height - height, 0.0)
            child.Arrange(New Rect(x, y, width, height))
            m_ShownRect = New Rect(If(Edge = Dock.Right, arrangeBounds.Width - shownWidth, 0.0), If(Edge = Dock.Bottom, arrangeBounds.Height - shownHeight, 0.0), shownWidth, shownHeight)
        End If
        Return arrangeBounds
    End Function

    Protected Overrides Function GetLayoutClip(layoutSlotSize As Size) As Geometry
        Return New RectangleGeometry(m_ShownRect)
    End Function
#End Region

End Class
