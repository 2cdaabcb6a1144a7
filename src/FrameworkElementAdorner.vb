Imports System.Windows.Documents

''' <summary>
''' An adorner that shows a framework element over the element it adorns, at the adorned element's size.
''' </summary>
Public Class FrameworkElementAdorner
    Inherits Adorner

    ''' <summary>
    ''' The adorner is both the logical and the visual parent of this child.
    ''' </summary>
    Private ReadOnly m_Child As FrameworkElement

    Public Sub New(child As FrameworkElement, adornedElement As FrameworkElement)
        MyBase.New(adornedElement)
        m_Child = child
        AddLogicalChild(child)
        ' The child is drawn and hit-tested only because it is added here and then reported by
        ' VisualChildrenCount and GetVisualChild.
        AddVisualChild(child)
    End Sub

    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return 1
        End Get
    End Property

    Protected Overrides Function GetVisualChild(index As Integer) As Visual
        ' The index is not checked; this is consistent only while the count is 1.
        Return m_Child
    End Function

    Protected Overrides Function MeasureOverride(constraint As Size) As Size
        ' The constraint is ignored, so the child always matches the adorned element: if the
        ' adorned element renders at 200x30, the child is measured at 200x30 and the adorner asks
        ' for 200x30.
        m_Child.Measure(AdornedElement.RenderSize)
        Return AdornedElement.RenderSize
    End Function

    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
        ' The child fills the whole arranged area from its top-left corner, laying it exactly over
        ' the adorned element.
        m_Child.Arrange(New Rect(finalSize))
        Return finalSize
    End Function

End Class
