' An adorner that hosts any content in a single ContentPresenter over a FrameworkElement, and
' places and sizes that content from alignment, placement, offset, wrapping and size-limit
' properties. MeasureOverride first measures the presenter and content at infinite size so that
' their DesiredSize holds natural dimensions. ArrangeOverride then reads those sizes through
' DetermineX, DetermineY, DetermineWidth and DetermineHeight, clamps the size with
' EnsureSizeConstraints, and arranges presenter and content at the same rectangle. In wrapping
' mode the width is capped to the space left on the current shell page, and the height grows by
' the number of lines needed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media
Imports Tormevo.Framework

Public Class AdornerHelper
    Inherits Adorner

    ' Private member variables
    Private m_visuals As VisualCollection
    ''' <summary>
    ''' The hosted presenter; its DesiredSize, as set by MeasureOverride, feeds every position and
    ''' size calculation below.
    ''' </summary>
    Private m_ContentPresenter As ContentPresenter

    ''' <summary>
    ''' Inside keeps the content within the adorned element's edges, and Outside moves it past the
    ''' aligned edge. Offset makes DetermineX return OffsetX alone, while DetermineY treats it like
    ''' Outside for Top and Bottom.
    ''' </summary>
    Public Enum AdornerPlacement
        Inside
        Outside
        Offset
    End Enum

#Region "Dependency Properties"

    ''' <summary>
    ''' The four anchor flags default to top-left; AnchorLeft is read by GetWrappedWidth to decide
    ''' whether the content's left position counts against the shell width left over.
    ''' </summary>
    Public Shared ReadOnly AnchorTopProperty As DependencyProperty =
        DependencyProperty.Register("AnchorTop",
            GetType(Boolean), GetType(AdornerHelper),
            New PropertyMetadata(True))
    Public Shared ReadOnly AnchorBottomProperty As DependencyProperty =
        DependencyProperty.Register("AnchorBottom",
            GetType(Boolean), GetType(AdornerHelper),
            New PropertyMetadata(False))
    Public Shared ReadOnly AnchorLeftProperty As DependencyProperty =
        DependencyProperty.Register("AnchorLeft",
            GetType(Boolean), GetType(AdornerHelper),
            New PropertyMetadata(True))
    Public Shared ReadOnly AnchorRightProperty As DependencyProperty =
        DependencyProperty.Register("AnchorRight",
            GetType(Boolean), GetType(AdornerHelper),
            New PropertyMetadata(False))

    Public Shared ReadOnly PlacementProperty As DependencyProperty =
        DependencyProperty.Register("Placement",
            GetType(AdornerPlacement), GetType(AdornerHelper),
            New PropertyMetadata(AdornerPlacement.Inside))

    ''' <summary>
    ''' When True, DetermineWidth uses GetWrappedWidth and DetermineHeight uses GetWrappedHeight
    ''' instead of the natural size.
    ''' </summary>
    Public Shared ReadOnly WrapContentsProperty As DependencyProperty =
        DependencyProperty.Register("WrapContents",
            GetType(Boolean), GetType(AdornerHelper),
            New PropertyMetadata(False))

    ''' <summary>
    ''' NaN means unset: ArrangeOverride uses PositionX as the left edge when it is a number and
    ''' otherwise computes it with DetermineX.
    ''' </summary>
    Public Shared ReadOnly PositionXProperty As DependencyProperty =
        DependencyProperty.Register("PositionX",
            GetType(Double), GetType(AdornerHelper),
            New PropertyMetadata(Double.NaN))
    ''' <summary>
    ''' ArrangeOverride overwrites this on every pass with the adorned element's desired height; the
    ''' vertical position itself always comes from DetermineY.
    ''' </summary>
    Public Shared ReadOnly PositionYProperty As DependencyProperty =
        DependencyProperty.Register("PositionY",
            GetType(Double), GetType(AdornerHelper),
            New PropertyMetadata(Double.NaN))
    ''' <summary>
    ''' Added to the computed X and Y in most alignment cases; with Offset placement OffsetX is the
    ''' whole X.
    ''' </summary>
    Public Shared ReadOnly OffsetXProperty As DependencyProperty =
        DependencyProperty.Register("OffsetX",
            GetType(Double), GetType(AdornerHelper),
            New PropertyMetadata(0.0R))
    Public Shared ReadOnly OffsetYProperty As DependencyProperty =
        DependencyProperty.Register("OffsetY",
            GetType(Double), GetType(AdornerHelper),
            New PropertyMetadata(0.0R))

    ''' <summary>
    ''' NaN turns each limit off. EnsureSizeConstraints applies the limits only during arrange,
    ''' maximum before minimum, so a minimum wins a conflict: HeightMaximum 50, HeightMinimum 80 and
    ''' a desired height of 100 end at 80.
    ''' </summary>
    Public Shared ReadOnly HeightMaximumProperty As DependencyProperty =
        DependencyProperty.Register("HeightMaximum",
            GetType(Double), GetType(AdornerHelper),
            New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly WidthMaximumProperty As DependencyProperty =
        DependencyProperty.Register("WidthMaximum",
            GetType(Double), GetType(AdornerHelper),
            New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly HeightMinimumProperty As DependencyProperty =
        DependencyProperty.Register("HeightMinimum",
            GetType(Double), GetType(AdornerHelper),
            New PropertyMetadata(Double.NaN))
    Public Shared ReadOnly WidthMinimumProperty As DependencyProperty =
        DependencyProperty.Register("WidthMinimum",
            GetType(Double), GetType(AdornerHelper),
            New PropertyMetadata(Double.NaN))

#End Region
#Region "Constructor"
Sub New(ByVal adornedElement As UIElement)
        ' The base constructor records the adorned element; the presenter is then added as the
        ' only visual child.
        MyBase.New(adornedElement)

        ' Create the collection of visual children required.
        m_visuals = New VisualCollection(Me)

        ' Initialize ContentPresenter
        m_ContentPresenter = New ContentPresenter

        ' Add the Presenter to the Adorner's Collection of Visual Children
        m_visuals.Add(m_ContentPresenter)

        ' Bind the Adorner's Visibility to the Adorned Element
        Dim b As New Binding("Visibility")
        ' Binding to the adorned element's Visibility makes the adorner hide and show with it,
        ' without extra code on either side.
        b.Source = Me.AdornedElement
        SetBinding(VisibilityProperty, b)
    End Sub

    Sub New(ByVal adornedElement As UIElement,
            ByVal content As Visual)
        ' Runs the full setup first so the presenter exists before Content is assigned to it.
        Me.New(adornedElement)
        Me.Content = content
    End Sub

#End Region

    ' This should always return 1. This control is a Hosting control
    ' It only has 1 child. which is the ContentPresenter included in m_Visuals
    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return m_visuals.Count
        End Get
    End Property

    ''' <summary>
    ''' Stored on the presenter, so FrameworkContent and both layout passes read the same object.
    ''' </summary>
    Public Property Content As Object
        Get
            Return m_ContentPresenter.Content
        End Get
        Set(ByVal value As Object)
            m_ContentPresenter.Content = value
        End Set
    End Property

    Public ReadOnly Property FrameworkContent As FrameworkElement
        Get
            ' Nothing when the content is not a FrameworkElement; MeasureOverride and
            ' ArrangeOverride call it without a check, so content must be a FrameworkElement
            ' before layout runs.
            Return TryCast(m_ContentPresenter.Content, FrameworkElement)
        End Get
    End Property

    Public ReadOnly Property MyAdornerLayer As AdornerLayer
        Get
            ' Looked up on each access; GetAdornerLayer returns Nothing when the element has no
            ' adorner layer above it, which DisposeMe checks.
            Return AdornerLayer.GetAdornerLayer(AdornedElement)
        End Get
    End Property

    Public ReadOnly Property AdornedElement As FrameworkElement
        Get
            ' Narrows the base property to FrameworkElement so ActualWidth and ActualHeight are
            ' reachable; DirectCast throws InvalidCastException if the adorned element is a plain
            ' UIElement.
            Return DirectCast(MyBase.AdornedElement, FrameworkElement)
        End Get
    End Property

    Public ReadOnly Property ShellHeight As Double
        Get
            ' Read from the current shell page's DesiredSize, so it reflects that page's last
            ' measure, not its rendered size.
            Return ShellPage.CurrentPage.DesiredSize.Height
        End Get
    End Property

    Public ReadOnly Property ShellWidth As Double
        Get
            Return ShellPage.CurrentPage.DesiredSize.Width
        End Get
    End Property

#Region "Position Properties"

    ''' <summary>
    ''' These write straight to the presenter's alignment, which DetermineX, DetermineY,
    ''' DetermineWidth and DetermineHeight switch on.
    ''' </summary>
    Public Property ContentVerticalAlignment As VerticalAlignment
        Get
            Return m_ContentPresenter.VerticalAlignment
        End Get
        Set(ByVal value As VerticalAlignment)
            m_ContentPresenter.VerticalAlignment = value
        End Set
    End Property

    Public Property ContentHorizontalAlignment As HorizontalAlignment
        Get
            Return m_ContentPresenter.HorizontalAlignment
        End Get
        Set(ByVal value As HorizontalAlignment)
            m_ContentPresenter.HorizontalAlignment = value
        End Set
    End Property

#End Region
#Region "Anchor Properties"

    'TOP
    Public Property AnchorTop As Boolean
        Get
            Return CBool(GetValue(AnchorTopProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(AnchorTopProperty, value)
        End Set
    End Property

    'BOTTOM
    Public Property AnchorBottom As Boolean
        Get
            Return CBool(GetValue(AnchorBottomProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(AnchorBottomProperty, value)
        End Set
    End Property

    'LEFT
    Public Property AnchorLeft As Boolean
        Get
            Return CBool(GetValue(AnchorLeftProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(AnchorLeftProperty, value)
        End Set
    End Property

    'RIGHT
    Public Property AnchorRight As Boolean
        Get
            Return CBool(GetValue(AnchorRightProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(AnchorRightProperty, value)
        End Set
    End Property

    Public Property Placement As AdornerPlacement
        Get
            Return CType(GetValue(PlacementProperty), AdornerPlacement)
        End Get
        Set(ByVal value As AdornerPlacement)
            SetValue(PlacementProperty, value)
        End Set
    End Property

#End Region

    Public Property WrapContents As Boolean
        Get
            Return CBool(GetValue(WrapContentsProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(WrapContentsProperty, value)
        End Set
    End Property

    Public Property PositionX As Double
        Get
            Return CDbl(GetValue(PositionXProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(PositionXProperty, value)
        End Set
    End Property

    Public Property PositionY As Double
        Get
            Return CDbl(GetValue(PositionYProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(PositionYProperty, value)
        End Set
    End Property

    Public Property OffsetX As Double
        Get
            Return CDbl(GetValue(OffsetXProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(OffsetXProperty, value)
        End Set
    End Property

    Public Property OffsetY As Double
        Get
            Return CDbl(GetValue(OffsetYProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(OffsetYProperty, value)
        End Set
    End Property

    Public Property HeightMaximum As Double
        Get
            Return CDbl(GetValue(HeightMaximumProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(HeightMaximumProperty, value)
        End Set
    End Property

    Public Property WidthMaximum As Double
        Get
            Return CDbl(GetValue(WidthMaximumProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(WidthMaximumProperty, value)
        End Set
    End Property

    Public Property HeightMinimum As Double
        Get
            Return CDbl(GetValue(HeightMinimumProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(HeightMinimumProperty, value)
        End Set
    End Property

    Public Property WidthMinimum As Double
        Get
            Return CDbl(GetValue(WidthMinimumProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(WidthMinimumProperty, value)
        End Set
    End Property

#Region "Overrides"

    ' Measure the Adorners
    Protected Overrides Function MeasureOverride(ByVal constraint As Size) As Size
        Try
            ' Infinite room lets the presenter and content report their natural size rather than
            ' one cut to the adorned element; later steps clamp it.
            Dim infiniteSize As New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity)
            m_ContentPresenter.Measure(infiniteSize)
            FrameworkContent.Measure(infiniteSize)

            ' Each visual child of the content is also measured at infinite size; the content must
            ' be a DependencyObject here, because VisualTreeHelper does not accept Nothing.
            Dim obj As DependencyObject = TryCast(Content, DependencyObject)

            If VisualTreeHelper.GetChildrenCount(obj) > 0 Then
                For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(obj) - 1
                    Dim child As UIElement = TryCast(VisualTreeHelper.GetChild(obj, i), UIElement)
                    child.Measure(infiniteSize)
                Next
            End If

        Catch ex As Exception
            Throw ex
        End Try

        ' The base receives the computed width and height only after the measures above, so
        ' DetermineWidth and DetermineHeight read fresh DesiredSize values.
        Return MyBase.MeasureOverride(New Size(DetermineWidth,
                                                DetermineHeight))
    End Function

    ' Arrange the Adorners
    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
        ' expose the last height to the container
        PositionY = AdornedElement.DesiredSize.Height

        ' An explicit PositionX overrides the computed left edge, while the top edge has no such
        ' override.
        Dim l As Double = PositionX
        If Double.IsNaN(l) Then l = DetermineX()


        Dim t As Double = DetermineY()

        ' Width and height are computed again from the measured sizes and then clamped, so the
        ' size limits affect arrange but not the measure result.
        Dim DesiredSize As System.Windows.Size = Nothing
        DesiredSize.Width = DetermineWidth()
        DesiredSize.Height = DetermineHeight()
        EnsureSizeConstraints(DesiredSize)

        ' Coordinates are relative to the adorned element's top-left. For example, Right
        ' alignment, Inside placement, element width 200, content width 50 and OffsetX 5 give l =
        ' 155.
        m_ContentPresenter.Arrange(New System.Windows.Rect(l, t, DesiredSize.Width, DesiredSize.Height))

        ' If the content is not a shape then we cannot bind its XY properties
        ' So set them manually
        Dim FC As FrameworkElement = TryCast(m_ContentPresenter.Content, FrameworkElement)
        ' Fixing Width and Height on the content makes it adopt the clamped size even if it would
        ' measure larger, replacing any size it had set itself.
        FC.Height = DesiredSize.Height
        FC.Width = DesiredSize.Width
        FC.Arrange(New Rect(l, t, DesiredSize.Width, DesiredSize.Height))

        Return MyBase.ArrangeOverride(New Size(DesiredSize.Width, DesiredSize.Height))
    End Function

    ''' <summary>
    ''' ByRef so the caller's Size is changed in place.
    ''' </summary>
    Private Sub EnsureSizeConstraints(ByRef DesiredSize As System.Windows.Size)
        If Not Double.IsNaN(HeightMaximum) And DesiredSize.Height > HeightMaximum Then DesiredSize.Height = HeightMaximum
        If Not Double.IsNaN(WidthMaximum) And DesiredSize.Width > WidthMaximum Then DesiredSize.Width = WidthMaximum
        If Not Double.IsNaN(HeightMinimum) And DesiredSize.Height < HeightMinimum Then DesiredSize.Height = HeightMinimum
        If Not Double.IsNaN(WidthMinimum) And DesiredSize.Width < WidthMinimum Then DesiredSize.Width = WidthMinimum
    End Sub

#End Region

#Region "Visual Tree"

    ' now provide logical and visual children
    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        ' Index 0 is the only child, the presenter.
        Return m_visuals(index)
    End Function

    ' deterime height
    Public Function DetermineHeight() As Double
        ' Starts at 0, which stays the result in wrapping mode when ShellWidth fails IsRealNumber.
        ' Without wrapping, Top, Bottom and Center use the presenter's measured height, while
        ' Stretch takes the adorned element's ActualHeight.
        Dim DesiredHeight As Double = 0.0R
        If WrapContents Then
            If ShellWidth.IsRealNumber Then DesiredHeight = GetWrappedHeight()

        Else

            Select Case m_ContentPresenter.VerticalAlignment
                Case VerticalAlignment.Top
                    Dim AnchorTop As Boolean = True
                    DesiredHeight = m_ContentPresenter.DesiredSize.Height
                Case VerticalAlignment.Bottom
                    Dim AnchorBottom As Boolean = True
                    DesiredHeight = m_ContentPresenter.DesiredSize.Height
                Case VerticalAlignment.Center
                    Dim AnchorCenter As Boolean = True
                    DesiredHeight = m_ContentPresenter.DesiredSize.Height
                Case VerticalAlignment.Stretch
                    Dim AnchorStretch As Boolean = True
                    DesiredHeight = AdornedElement.ActualHeight ' Set its initial desired height to the height of the Adorned Element
            End Select

        End If
        Return DesiredHeight
    End Function

    ''' <summary>
    ''' Treats the content as one line of its measured height and counts how many lines are needed
    ''' at the wrapped width. For example, natural width 300, height 20 and wrapped width 120 give
    ''' Ceiling(2.5) = 3 lines, so 60.
    ''' </summary>
    Public Function GetWrappedHeight() As Double
        ' Determine iteration required for full text wrap
        Dim wrappedWidth As Double = GetWrappedWidth()
        ' Content that already fits, or a zero wrapped width, keeps a single line, which also
        ' avoids dividing by zero.
        If m_ContentPresenter.DesiredSize.Width <= wrappedWidth OrElse wrappedWidth = 0R Then
            Return m_ContentPresenter.DesiredSize.Height
        Else
            Return m_ContentPresenter.DesiredSize.Height * Math.Ceiling(m_ContentPresenter.DesiredSize.Width / wrappedWidth)
        End If

    End Function

    ' deterime width
    Private Function DetermineWidth() As Double
        ' The base width is the wrapped width or the natural width. Stretch then replaces it with
        ' the adorned element's ActualWidth, even in wrapping mode, while Left, Right and Center
        ' keep it.
        Dim DesiredWidth As Double
        If WrapContents Then
            DesiredWidth = GetWrappedWidth()
        Else
            DesiredWidth = m_ContentPresenter.DesiredSize.Width
        End If

        Select Case m_ContentPresenter.HorizontalAlignment
            Case HorizontalAlignment.Left
            Case HorizontalAlignment.Right
            Case HorizontalAlignment.Center
            Case HorizontalAlignment.Stretch
                DesiredWidth = AdornedElement.ActualWidth ' Set its initial desired width to the width of the Adorned Element
        End Select
        Return DesiredWidth
    End Function

    ''' <summary>
    ''' Caps the width at what remains of the shell page to the right of the content, kept between 0
    ''' and the natural width.
    ''' </summary>
    Public Function GetWrappedWidth() As Double
        Dim wrappedWidth As Double = m_ContentPresenter.DesiredSize.Width
        Dim xOffset As Double = 0R
        ' With AnchorLeft, the content's left edge is its own X from DetermineX plus the adorned
        ' element's position within the shell page; PositionX is not considered here.
        If AnchorLeft Then xOffset = DetermineX() + GetAdornedElementPosition.X

        ' Example: ShellWidth 800, element at X 600, DetermineX 10 and natural width 300 give 800
        ' - 610 = 190. A negative result becomes 0, and anything above 300 becomes 300.
        Dim remainingWidth As Double = ShellWidth - xOffset
        remainingWidth = IIf(remainingWidth < 0R, 0, remainingWidth)
        remainingWidth = IIf(remainingWidth > wrappedWidth, wrappedWidth, remainingWidth)
        Return remainingWidth
    End Function

    ' determine X
    Private Function DetermineX() As Double
        ' Offset placement ignores horizontal alignment entirely.
        If Placement = AdornerPlacement.Offset Then Return OffsetX

        Select Case ContentHorizontalAlignment
            Case HorizontalAlignment.Left
                If Placement = AdornerPlacement.Outside Then
                    ' Outside on the left puts the content's right edge on the element's left
                    ' edge, then shifts it by OffsetX.
                    Return -m_ContentPresenter.DesiredSize.Width + OffsetX
                Else
                    Return OffsetX
                End If
            Case HorizontalAlignment.Right
                If Placement = AdornerPlacement.Outside Then
                    Dim AdornedWidth = AdornedElement.ActualWidth
                    ' Outside on the right starts the content at the element's right edge; Inside
                    ' instead ends it there.
                    Return AdornedWidth + OffsetX
                Else
                    Dim ContentWidth = m_ContentPresenter.DesiredSize.Width
                    Dim AdornedWidth = AdornedElement.ActualWidth
                    Return AdornedWidth - ContentWidth + OffsetX
                End If

            Case HorizontalAlignment.Center
                Dim ContentWidth = m_ContentPresenter.DesiredSize.Width
                Dim AdornedWidth = AdornedElement.ActualWidth
                ' Centers on the element: width 200, content 60 and OffsetX 0 give 100 - 30 = 70.
                Return (AdornedWidth / 2) - (ContentWidth / 2) + OffsetX
            Case HorizontalAlignment.Stretch
                Dim AnchorStretch As Boolean = True
                ' Stretch returns a fixed value and ignores OffsetX.
                Return 20
        End Select

        ' Reached only for a value outside the four alignments.
        Return 0.0R
    End Function

    ' determine y
    Private Function DetermineY() As Double
        Dim AnchorStretch As Boolean
        ' Top with Outside or Offset puts the content's bottom edge on the element's top edge, and
        ' Bottom with either starts it at the element's bottom. Inside aligns it within the
        ' element, and each case adds OffsetY.
        Select Case ContentVerticalAlignment
            Case VerticalAlignment.Top
                Select Case Placement
                    Case AdornerPlacement.Outside
                        Return -m_ContentPresenter.DesiredSize.Height + OffsetY
                    Case AdornerPlacement.Offset
                        Return -m_ContentPresenter.DesiredSize.Height + OffsetY
                    Case Else
                        Return OffsetY
                End Select
            Case VerticalAlignment.Bottom
                Select Case Placement
                    Case AdornerPlacement.Outside
                        Dim AdornedHeight = AdornedElement.ActualHeight
                        Return AdornedHeight + OffsetY
                    Case AdornerPlacement.Offset
                        Dim AdornedHeight = AdornedElement.ActualHeight
                        Return AdornedHeight + OffsetY
                    Case Else
                        Dim ContentHeight = m_ContentPresenter.DesiredSize.Height
                        Dim AdornedHeight = AdornedElement.ActualHeight
                        Return AdornedHeight - ContentHeight + OffsetY
                End Select
            Case VerticalAlignment.Center
                Dim ContentHeight = m_ContentPresenter.DesiredSize.Height ' The content's Height
                Dim AdornedHeight = AdornedElement.ActualHeight ' The AdornedElement's Height
                ' Center example: element height 100, content 40 and OffsetY 0 give 50 - 20 = 30.
                Return (AdornedHeight / 2) - (ContentHeight / 2) + OffsetY
            Case VerticalAlignment.Stretch
                ' Whilst stretching the control X,Y,should be taken from the AdornedElement's origin
                Return 0.0R
        End Select
        Return 0.0R
    End Function

    Function GetAdornedElementPosition() As Point
        Try
            ' Converting the element's origin to screen coordinates and back into the shell page
            ' gives its position within that page. Any failure, such as an element not yet shown
            ' on screen, yields (0, 0).
            Dim p As Point = ShellPage.CurrentPage.PointFromScreen(AdornedElement.PointToScreen(New Point(0, 0)))
            Return p
        Catch
            Return New Point(0, 0)
        End Try
    End Function

#Region "Memory Management"
    Public Sub Close()
        ' Close is the same as DisposeMe with True.
        DisposeMe(True)
    End Sub

    Public Sub DisposeMe(Value As Boolean)
        ' Only when an adorner layer exists does it unsubscribe DisposeMe from the RemoveHotkeys
        ' event and remove itself from the layer.
        If MyAdornerLayer IsNot Nothing Then
            Clinic.ViewModel.EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.RemoveHotkeys)().Unsubscribe(AddressOf DisposeMe)
            MyAdornerLayer.Remove(Me)
        End If
        Finalize()
    End Sub
#End Region

#End Region

End Class
