' Draws a half-transparent hint over a control, hosting it in a single content presenter inside
' the adorner layer. Hit testing is off, so clicks reach the control underneath.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Documents

Public Class GenericAdorner
    Inherits Adorner

    Private ReadOnly contentPresenter As ContentPresenter

    Public Sub New(ByVal adornedElement As UIElement, ByVal cueBanner As Object)
        MyBase.New(adornedElement)

        Me.IsHitTestVisible = False

        contentPresenter = New ContentPresenter()
        contentPresenter.Content = cueBanner
        contentPresenter.Opacity = 0.5
        ' The hint is moved in by margin plus padding so it lines up with the control's content.
        ' For example, a left margin of 2 and a left padding of 3 put it 5 units in.
        contentPresenter.Margin = New Thickness(Control.Margin.Left + Control.Padding.Left, Control.Margin.Top + Control.Padding.Top, 0, 0)
    End Sub

    Private ReadOnly Property Control() As Control
        Get
            ' DirectCast throws if the adorned element is not a Control, and the constructor
            ' already reads this property.
            Return DirectCast(AdornedElement, Control)
        End Get
    End Property

    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        ' The index is ignored because VisualChildrenCount reports exactly one child.
        Return contentPresenter
    End Function

    Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
        Get
            Return 1
        End Get
    End Property

    Protected Overrides Function MeasureOverride(ByVal constraint As Size) As Size
        ' The presenter is measured against the control's rendered size, not the constraint, so
        ' the adorner matches the control.
        contentPresenter.Measure(Control.RenderSize)
        Return Control.RenderSize
    End Function

    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        contentPresenter.Arrange(New Rect(finalSize))
        Return finalSize
    End Function
End Class
