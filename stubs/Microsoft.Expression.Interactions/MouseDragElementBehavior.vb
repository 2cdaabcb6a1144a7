''' Stand-in for the Blend MouseDragElementBehavior (Microsoft.Expression.Interactivity.Layout): dragging the element
''' with the left mouse button moves it through a TranslateTransform in its RenderTransform.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports System.Windows.Media

Namespace Microsoft.Expression.Interactivity.Layout

    ''' <summary>Lets the user drag the associated element; the offset is kept in its RenderTransform.</summary>
    Public Class MouseDragElementBehavior
        Inherits Behavior(Of FrameworkElement)

#Region "Fields"
        ''' <summary>
        ''' In this stub, the drag offset lives only in this transform: there are no X, Y or
        ''' ConstrainToParentBounds properties, and no DragBegun, Dragging or DragFinished events
        ''' are raised, unlike the Blend behavior, which exposes and raises them.
        ''' </summary>
        Private m_Translate As TranslateTransform
        Private m_StartPoint As Point
        Private m_StartX As Double
        Private m_StartY As Double
        Private m_IsDragging As Boolean
#End Region

#Region "Overrides"
        Protected Overrides Sub OnAttached()
            MyBase.OnAttached()
            AddHandler AssociatedObject.MouseLeftButtonDown, AddressOf OnMouseLeftButtonDown
            AddHandler AssociatedObject.MouseMove, AddressOf OnMouseMove
            AddHandler AssociatedObject.MouseLeftButtonUp, AddressOf OnMouseLeftButtonUp
            AddHandler AssociatedObject.LostMouseCapture, AddressOf OnLostMouseCapture
        End Sub

        Protected Overrides Sub OnDetaching()
            EndDrag()
            RemoveHandler AssociatedObject.MouseLeftButtonDown, AddressOf OnMouseLeftButtonDown
            RemoveHandler AssociatedObject.MouseMove, AddressOf OnMouseMove
            RemoveHandler AssociatedObject.MouseLeftButtonUp, AddressOf OnMouseLeftButtonUp
            RemoveHandler AssociatedObject.LostMouseCapture, AddressOf OnLostMouseCapture
            MyBase.OnDetaching()
        End Sub
#End Region

#Region "Dragging"
        ''' <summary>The element's position is measured against its parent, which does not move with it.</summary>
        Private Function Reference() As IInputElement
            Dim parent As IInputElement = TryCast(VisualTreeHelper.GetParent(AssociatedObject), IInputElement)
            Return If(parent, DirectCast(AssociatedObject, IInputElement))
        End Function

        ''' <summary>The TranslateTransform in the element's RenderTransform; one is added when none is there
        ''' (the RenderTransform may have been cleared or replaced since the last drag).</summary>
        Private Function EnsureTranslate() As TranslateTransform
            Dim current As Transform = AssociatedObject.RenderTransform
            Dim translate As TranslateTransform = TryCast(current, TranslateTransform)
            If translate IsNot Nothing AndAlso Not translate.IsFrozen Then Return translate
            translate = New TranslateTransform()
            If current Is Nothing OrElse current.Value.IsIdentity Then
                AssociatedObject.RenderTransform = translate
            ElseIf TypeOf current Is TranslateTransform Then
                translate.X = current.Value.OffsetX
                translate.Y = current.Value.OffsetY
                AssociatedObject.RenderTransform = translate
            Else
                Dim group As New TransformGroup()
                group.Children.Add(current)
                group.Children.Add(translate)
                AssociatedObject.RenderTransform = group
            End If
            Return translate
        End Function

        Private Sub OnMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
            m_Translate = EnsureTranslate()
            m_StartPoint = e.GetPosition(Reference())
            m_StartX = m_Translate.X
            m_StartY = m_Translate.Y
            m_IsDragging = AssociatedObject.CaptureMouse()
            If m_IsDragging Then e.Handled = True
        End Sub

        Private Sub OnMouseMove(sender As Object, e As MouseEventArgs)
            If Not m_IsDragging Then Return
            Dim current As Point = e.GetPosition(Reference())
            m_Translate.X = m_StartX + (current.X - m_StartPoint.X)
            m_Translate.Y = m_StartY + (current.Y - m_StartPoint.Y)
        End Sub

        Private Sub OnMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
            If m_IsDragging Then e.Handled = True
            EndDrag()
        End Sub

        Private Sub OnLostMouseCapture(sender As Object, e As MouseEventArgs)
            m_IsDragging = False
        End Sub

        Private Sub EndDrag()
            If m_IsDragging Then
                m_IsDragging = False
                AssociatedObject.ReleaseMouseCapture()
            End If
        End Sub
#End Region

    End Class

End Namespace
