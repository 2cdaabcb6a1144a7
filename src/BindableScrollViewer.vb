Imports System
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' A ScrollViewer that copies its extent and offsets into plain dependency properties after every
''' scroll. The offsets can then be bound two-way, which ScrollViewer's own read-only
''' HorizontalOffset and VerticalOffset do not allow. Writing a bound offset scrolls the viewer.
''' </summary>
Public Class BindableScrollViewer
    Inherits System.Windows.Controls.ScrollViewer

    ' Set by the first ScrollChanged, once the viewer has a measured extent to clamp against.
    Private m_HasScrolled As Boolean

#Region " Scrollable Height "

#Region " BindableScrollableHeight "

    ''' <summary>
    ''' An implementation-specific replacement value for the <see cref="ScrollViewer.ScrollableHeightProperty"/> dependency property.
    '''
    ''' </summary>
    Public Shared ReadOnly BindableScrollableHeightProperty As DependencyProperty = DependencyProperty.Register("BindableScrollableHeight",
                                                                                                               GetType(Double),
                                                                                                               GetType(BindableScrollViewer),
                                                                                                               New PropertyMetadata(ScrollableHeightProperty.DefaultMetadata.DefaultValue))

    ''' <summary>
    ''' An implementation-specific replacement value for the <see cref="ScrollViewer.ScrollableHeight"/> property.
    '''
    ''' </summary>
    Public Property BindableScrollableHeight As Double
        Get
            Return CType(GetValue(BindableScrollableHeightProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(BindableScrollableHeightProperty, value)
        End Set
    End Property

#End Region

#End Region

#Region " Scrollable Width "

#Region " BindableScrollableWidth "

    ' <summary>
    ' An implementation-specific replacement value for the <see cref="ScrollViewer.ScrollableWidthProperty"/> dependency property.
    '
    ' </summary>
    Public Shared ReadOnly BindableScrollableWidthProperty As DependencyProperty = DependencyProperty.Register("BindableScrollableWidth",
                                                                                                              GetType(Double),
                                                                                                              GetType(BindableScrollViewer),
                                                                                                              New PropertyMetadata(ScrollableWidthProperty.DefaultMetadata.DefaultValue))

    ' <summary>
    ' An implementation-specific replacement value for the <see cref="ScrollViewer.ScrollableWidth"/> property.
    '
    ' </summary>
    Public Property BindableScrollableWidth As Double
        Get
            Return CType(GetValue(BindableScrollableWidthProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(BindableScrollableWidthProperty, value)
        End Set
    End Property

#End Region

#End Region

#Region " Horizontal Offset "

#Region " BindableHorizontalOffset "

    ' <summary>
    ' An implementation-specific replacement value for the <see cref="ScrollViewer.HorizontalOffsetProperty"/> dependency property.
    '
    ' </summary>
    Public Shared ReadOnly BindableHorizontalOffsetProperty As DependencyProperty = DependencyProperty.Register("BindableHorizontalOffset",
                                                                                                                GetType(Double),
                                                                                                                GetType(BindableScrollViewer),
                                                                                                                New PropertyMetadata(ScrollViewer.HorizontalOffsetProperty.DefaultMetadata.DefaultValue, AddressOf OnBindableHorizontalOffsetChanged, AddressOf CoerceBindableHorizontalOffset))

    ' <summary>
    ' An implementation-specific replacement value for the <see cref="ScrollViewer.HorizontalOffset"/> property.
    '
    ' </summary>
    Public Property BindableHorizontalOffset As Double
        Get
            Return CType(GetValue(BindableHorizontalOffsetProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(BindableHorizontalOffsetProperty, value)
        End Set
    End Property

    ' <summary>
    ' The <see cref="PropertyMetadata.PropertyChangedCallback"/> of the <see cref="BindableScrollViewer.BindableHorizontalOffsetProperty"/> property.
    '
    ' </summary>
    Public Shared Sub OnBindableHorizontalOffsetChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        ' TryCast yields Nothing for any other owner type, so the callback then does nothing.
        Dim owner As BindableScrollViewer = TryCast(d, BindableScrollViewer)
        If (owner IsNot Nothing) Then
            owner.OnBindableHorizontalOffsetChanged(e)
        End If

    End Sub

    ' Provides a secure method for forcing a new value for the <see cref="BindableScrollViewer.BindableHorizontalOffset"/> property.
    '
    ' </summary>
    ' <param name="d">The object on which to coerce the property value.</param>
    ' <param name="value">The value to coerce.</param>
    ' <returns>The coerced value.</returns>
    Public Shared Function CoerceBindableHorizontalOffset(ByVal d As DependencyObject, ByVal value As Object) As Object

        Dim owner As BindableScrollViewer = TryCast(d, BindableScrollViewer)
        ' For an owner that is not a BindableScrollViewer, the value passes through unclamped.
        If (owner Is Nothing) Then
            Return value
        End If
        ' Defers to the instance overload, which clamps against the current extent.
        Return owner.CoerceBindableHorizontalOffset(value)

    End Function

#End Region

#End Region

#Region " Vertical Offset "

#Region " BindableVerticalOffset "

    ' <summary>
    ' An implementation-specific replacement value for the <see cref="ScrollViewer.VerticalOffsetProperty"/> dependency property.
    '
    ' </summary>
    Public Shared ReadOnly BindableVerticalOffsetProperty As DependencyProperty = DependencyProperty.Register("BindableVerticalOffset",
                                                                                                              GetType(Double),
                                                                                                              GetType(BindableScrollViewer),
                                                                                                              New PropertyMetadata(ScrollViewer.VerticalOffsetProperty.DefaultMetadata.DefaultValue, AddressOf OnBindableVerticalOffsetChanged, AddressOf CoerceBindableVerticalOffset))

    ' <summary>
    ' An implementation-specific replacement value for the <see cref="ScrollViewer.VerticalOffset"/> property.
    '
    ' </summary>
    Public Property BindableVerticalOffset As Double
        Get
            Return CType(GetValue(BindableVerticalOffsetProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(BindableVerticalOffsetProperty, value)
        End Set
    End Property

    ' <summary>
    ' The <see cref="PropertyMetadata.PropertyChangedCallback"/> of the <see cref="BindableScrollViewer.BindableVerticalOffsetProperty"/> property.
    '
    ' </summary>
    Public Shared Sub OnBindableVerticalOffsetChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        ' Same dispatch as the horizontal callback: other owner types are ignored.
        Dim owner As BindableScrollViewer = TryCast(d, BindableScrollViewer)
        If (owner IsNot Nothing) Then
            owner.OnBindableVerticalOffsetChanged(e)
        End If

    End Sub

    ' Provides a secure method for forcing a new value for the <see cref="BindableScrollViewer.BindableVerticalOffset"/> property.
    '
    ' </summary>
    ' <param name="d">The object on which to coerce the property value.</param>
    ' <param name="value">The value to coerce.</param>
    ' <returns>The coerced value.</returns>
    Public Shared Function CoerceBindableVerticalOffset(ByVal d As DependencyObject, ByVal value As Object) As Object

        Dim owner As BindableScrollViewer = TryCast(d, BindableScrollViewer)
        ' For an owner that is not a BindableScrollViewer, the value passes through unclamped.
        If (owner Is Nothing) Then
            Return value
        End If
        Return owner.CoerceBindableVerticalOffset(value)

    End Function

#End Region

#End Region

#Region " Change Handlers "

    ''' <summary>
    ''' Runs for every scroll, extent or viewport change, and keeps the bindable copies in step with
    ''' the viewer.
    ''' </summary>
    Private Sub BindableScrollViewer_ScrollChanged(ByVal sender As Object, ByVal e As ScrollChangedEventArgs) Handles Me.ScrollChanged

        m_HasScrolled = True
        ' The "Scrollable" properties receive the extent minus the viewport, as ScrollViewer's own do.
        ' The extents must be set before the offsets, because offset coercion clamps against them.
        ' For example, content grows from 500 to 900 and the offset moves to 700. Set first, the
        ' offset would be clamped to the old 500.
        BindableScrollableHeight = Math.Max(0.0, e.ExtentHeight - e.ViewportHeight)
        BindableScrollableWidth = Math.Max(0.0, e.ExtentWidth - e.ViewportWidth)
        ' The changed callback then finds HorizontalOffset already equal to the new value and
        ' returns without scrolling again.
        BindableHorizontalOffset = e.HorizontalOffset
        BindableVerticalOffset = e.VerticalOffset

    End Sub

    ' <summary>
    ' Handles the <see cref="PropertyMetadata.PropertyChangedCallback"/> of the <see cref="BindableScrollViewer.BindableHorizontalOffset"/> property.
    '
    ' </summary>
    ' <param name="e">The event data for the <see cref="PropertyChangedCallback"/>.</param>
    Public Sub OnBindableHorizontalOffsetChanged(ByVal e As DependencyPropertyChangedEventArgs)

        ' Force the ScrollOwner to refresh its Effective value.
        CoerceValue(BindableHorizontalOffsetProperty)

        ' Note: The following algorithm is used by both BindableHorizontalOffsetProperty and BindableVerticalOffsetProperty.
        ' However, the properties and methods of the Horizontal implementation cannot be turned into variables.
        ' Therefore readers should consider the code below a pseudo-code abstraction of those two implementations.

        ' Equivalent of regular scroll:
        ' If a system property is bound to the e.g. VerticalOffset property, then conditional equality check prevents recursive layout cycle.
        ' Visual result is smooth scrolling.
        If (HorizontalOffset = BindableHorizontalOffset) Then
            Return
        End If

        ' Equivalent of mouse drag scroll (viewer may jump, however, visual result is smooth scrolling):
        ' In the case where no system property is bound to the e.g. VerticalOffset property, this code breaks out a potential infinite measure/arrange cycle.
        ScrollToHorizontalOffset(BindableHorizontalOffset)

    End Sub

    ' <summary>
    ' Handles the <see cref="BindableScrollViewer.OnBindableHorizontalOffsetChanged"/> call to coerce the value of the property.
    '
    ' <param name="value">The current value of the sender dependency property.</param></summary>
    Protected Function CoerceBindableHorizontalOffset(ByVal value As Object) As Double

        ' A Nothing value keeps the viewer's current offset instead of failing in the cast below.
        If (value Is Nothing) Then
            Return Me.HorizontalOffset
        End If

        Dim offset As Double = CType(value, Double)
        ' Clamps to the range 0 to the scrollable width. With a scrollable width of 800, -20 becomes
        ' 0 and 1000 becomes 800. Until the first ScrollChanged, only the lower bound applies and
        ' the viewer clamps the rest once it has laid out.
        If (Not m_HasScrolled) Then
            Return Math.Max(0.0, offset)
        End If
        Return Math.Max(0.0, Math.Min(offset, Me.BindableScrollableWidth))

    End Function

    ''' <summary>
    ''' Vertical counterpart of OnBindableHorizontalOffsetChanged; the same rules apply with
    ''' VerticalOffset and ScrollToVerticalOffset.
    ''' </summary>
    Public Sub OnBindableVerticalOffsetChanged(ByVal e As DependencyPropertyChangedEventArgs)

        ' Force the ScrollOwner to refresh its Effective value.
        CoerceValue(BindableVerticalOffsetProperty)

        ' Note: The following algorithm is used by both BindableHorizontalOffsetProperty and BindableVerticalOffsetProperty.
        ' However, the properties and methods of the Horizontal implementation cannot be turned into variables.
        ' Therefore readers should consider the code below a pseudo-code abstraction of those two implementations.

        ' Equivalent of regular scroll:
        ' If a system property is bound to the e.g. VerticalOffset property, then conditional equality check prevents recursive layout cycle.
        ' Visual result is smooth scrolling.
        If (VerticalOffset = BindableVerticalOffset) Then
            Return
        End If

        ' Equivalent of mouse drag scroll (viewer may jump, however, visual result is smooth scrolling):
        ' In the case where no system property is bound to the e.g. VerticalOffset property, this code breaks out a potential infinite measure/arrange cycle.
        ScrollToVerticalOffset(BindableVerticalOffset)

    End Sub

    ' <summary>
    ' Handles the <see cref="BindableScrollViewer.OnBindableVerticalOffsetChanged"/> call to coerce the value of the property.
    '
    ' <param name="value">The current value of the sender dependency property.</param></summary>
    Protected Function CoerceBindableVerticalOffset(ByVal value As Object) As Double

        ' A Nothing value keeps the viewer's current offset instead of failing in the cast below.
        If (value Is Nothing) Then
            Return Me.VerticalOffset
        End If

        Dim offset As Double = CType(value, Double)
        ' Clamps to the range 0 to the scrollable height. For example, with a height of 1200, 1500
        ' becomes 1200. Until the first ScrollChanged, only the lower bound applies.
        If (Not m_HasScrolled) Then
            Return Math.Max(0.0, offset)
        End If
        Return Math.Max(0.0, Math.Min(offset, Me.BindableScrollableHeight))

    End Function


#End Region

End Class
