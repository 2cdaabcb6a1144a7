' Extends the WPF Expander so that the header toggle button and the content presenter are sized
' during measure according to the expand direction. OnApplyTemplate finds the two named template
' parts, and MeasureOverride uses them only once both lookups have succeeded. When the item is
' expanded but the button is squeezed below ExpandButtonHeight along the expand axis,
' MeasureOverride collapses the item and asks the enclosing MultiExpandPanel to measure again. The
' dependency properties carry settings for the control template to bind to.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

''' <summary>
''' These names must match the lookups in OnApplyTemplate; if a template lacks a part, the matching
''' field stays Nothing and MeasureOverride skips the steps that need it.
''' </summary>
<TemplatePart(Name:="Part_ExpanderContentPresenter", Type:=GetType(ContentPresenter)), TemplatePart(Name:="Part_HeaderToggleButton", Type:=GetType(ToggleButton))>
Public Class MultiExpandPanelItem
  Inherits Expander

#Region "Member Variables"
  ''' <summary>
  ''' Both part fields are filled only by OnApplyTemplate, so they are Nothing until a template has
  ''' been applied.
  ''' </summary>
  Private m_headerToggleButton As ToggleButton
  Private m_expanderContentPresenter As ContentPresenter
  Private m_IsContentEnabled As Boolean
#End Region

#Region "Constructor"
  Sub New()
    MyBase.New()
  End Sub
#End Region

#Region "Properties"

  Public ReadOnly Property HeaderToggleButton() As ToggleButton
    Get
      Return m_headerToggleButton
    End Get
  End Property

  ''' <summary>
  ''' Up and Down give Vertical, and Left and Right give Horizontal; MeasureOverride uses this to
  ''' decide whether it adjusts the header button's Height or its Width.
  ''' </summary>
  Protected ReadOnly Property ControlOrientation() As Orientation
    Get
      Select Case Me.ExpandDirection
        Case System.Windows.Controls.ExpandDirection.Down, System.Windows.Controls.ExpandDirection.Up
          Return Orientation.Vertical
        Case Else
          Return Orientation.Horizontal
      End Select
    End Get
  End Property

  Public Property IsFixedSize As Boolean
    Get
      Return DirectCast(GetValue(IsFixedSizeProperty), Boolean)
    End Get
    Set(ByVal value As Boolean)
      SetValue(IsFixedSizeProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Despite the name, this is the button's extent along the expand axis: a height for Up and Down
  ''' and a width for Left and Right.
  ''' </summary>
  Public Property ExpandButtonHeight As Double
    Get
      Return DirectCast(GetValue(ExpandButtonHeightProperty), Double)
    End Get
    Set(ByVal value As Double)
      SetValue(ExpandButtonHeightProperty, value)
    End Set
  End Property

  Public Property IsContentEnabled As Boolean
    Get
      Return CBool(GetValue(IsContentEnabledProperty))
    End Get
    Set(value As Boolean)
      SetValue(IsContentEnabledProperty, value)
    End Set
  End Property

  Public Property ShowIsContentEnabled As Boolean
    Get
      Return CBool(GetValue(ShowIsContentEnabledProperty))
    End Get
    Set(value As Boolean)
      SetValue(ShowIsContentEnabledProperty, value)
    End Set
  End Property

  Public Property PageValidationErrorCount() As Integer
    Get
      Return GetValue(PageValidationErrorCountProperty)
    End Get
    Set(ByVal value As Integer)
      SetValue(PageValidationErrorCountProperty, value)
    End Set
  End Property

  Public Property ContentPadding As Thickness
    Get
      Return DirectCast(GetValue(ContentPaddingProperty), Thickness)
    End Get
    Set(ByVal value As Thickness)
      SetValue(ContentPaddingProperty, value)
    End Set
  End Property

  Public Property VerticalScrollBarVisibility As ScrollBarVisibility
    Get
      Return DirectCast(GetValue(VerticalScrollBarVisibilityProperty), ScrollBarVisibility)
    End Get
    Set(ByVal value As ScrollBarVisibility)
      SetValue(VerticalScrollBarVisibilityProperty, value)
    End Set
  End Property

  Public Property HorizontalScrollBarVisiblity As ScrollBarVisibility
    Get
      Return DirectCast(GetValue(HorizontalScrollBarVisibilityProperty), ScrollBarVisibility)
    End Get
    Set(ByVal value As ScrollBarVisibility)
      SetValue(HorizontalScrollBarVisibilityProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Clamps the header button to ExpandButtonHeight on the expand axis, then measures the parts,
  ''' then returns the base Expander's result. Example with Down, ExpandButtonHeight 23, Height 100
  ''' and constraint height 15: the button gets Min(23, 15) = 15, and because 15 &lt; 23 while
  ''' expanded, the item collapses. If Height is unset it is NaN, so the &gt;= test is false and the
  ''' button keeps its current size.
  ''' </summary>
  Protected Overrides Function MeasureOverride(constraint As Size) As Size

    If m_headerToggleButton IsNot Nothing Then
      If ControlOrientation = Orientation.Vertical Then
        If Me.Height >= ExpandButtonHeight Then
          m_headerToggleButton.Height = Math.Min(ExpandButtonHeight, constraint.Height)
        End If
        'If the control is expanded and the clips out the side buttons 
        If m_headerToggleButton.Height < ExpandButtonHeight And Me.IsExpanded Then
          m_headerToggleButton.Height = Math.Min(ExpandButtonHeight, constraint.Height)
          Me.IsExpanded = False
          ' After collapsing, the parent panel's measure is invalidated so the panel lays out
          ' again with this item collapsed.
          Me.GetVisualParent(Of MultiExpandPanel).InvalidateMeasure()
        End If
      Else
        ' This is the horizontal mirror of the branch above and compares Width against the same
        ' ExpandButtonHeight value.
        If Me.Width >= ExpandButtonHeight Then
          m_headerToggleButton.Width = Math.Min(ExpandButtonHeight, constraint.Width)
        End If
        'If the control is expanded and the clips out the side buttons 
        If m_headerToggleButton.Width < ExpandButtonHeight And Me.IsExpanded Then
          m_headerToggleButton.Width = Math.Min(ExpandButtonHeight, constraint.Width)
          Me.IsExpanded = False
          Me.GetVisualParent(Of MultiExpandPanel).InvalidateMeasure()
        End If
      End If
    End If

    If m_headerToggleButton IsNot Nothing AndAlso m_expanderContentPresenter IsNot Nothing Then
    ' The button is measured first because its DesiredSize is subtracted from the space offered to
    ' the content.
    m_headerToggleButton.Measure(constraint)
    If IsExpanded Then
      ' For example, a 200x300 constraint with a 30x23 button gives the content 170x277; both
      ' dimensions are reduced by the button's size.
      m_expanderContentPresenter.Measure(New Size(constraint.Width - m_headerToggleButton.DesiredSize.Width, constraint.Height - m_headerToggleButton.DesiredSize.Height))
    Else
      ' A collapsed item offers its content no space at all.
      m_expanderContentPresenter.Measure(New Size(0, 0))
    End If
    End If

    'return base'd since we want base expander behavior
    Return MyBase.MeasureOverride(constraint)
  End Function


#End Region

#Region "Methods"

  ''' <summary>
  ''' Runs each time a template is applied, so the part fields always refer to the current template;
  ''' TryCast yields Nothing when a part has the wrong type.
  ''' </summary>
  Public Overrides Sub OnApplyTemplate()
    MyBase.OnApplyTemplate()

    m_expanderContentPresenter = TryCast(Me.Template.FindName("Part_ExpanderContentPresenter", Me), ContentPresenter)
    m_headerToggleButton = TryCast(Me.Template.FindName("Part_HeaderToggleButton", Me), ToggleButton)

  End Sub

#End Region

#Region "Dependency Properties"

  ''' <summary>
  ''' AffectsMeasure means that setting this value invalidates measure; the value itself is not read
  ''' anywhere in this class.
  ''' </summary>
  Public Shared ReadOnly IsFixedSizeProperty As DependencyProperty = _
      DependencyProperty.Register("IsFixedSize", _
                                  GetType(Boolean), _
                                  GetType(MultiExpandPanelItem), _
                                  New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.AffectsMeasure))


  ''' <summary>
  ''' The default is 23.0; plain PropertyMetadata means that a change does not invalidate measure by
  ''' itself and takes effect on the next measure pass.
  ''' </summary>
  Public Shared ReadOnly ExpandButtonHeightProperty As DependencyProperty = _
      DependencyProperty.Register("ExpandButtonHeight", _
                                  GetType(Double), _
                                  GetType(MultiExpandPanelItem), _
                                  New PropertyMetadata(23.0))

  ''' <summary>
  ''' The default is True; this class does not read the value.
  ''' </summary>
  Public Shared ReadOnly IsContentEnabledProperty As DependencyProperty = _
      DependencyProperty.Register("IsContentEnabled", _
                                  GetType(Boolean), _
                                  GetType(MultiExpandPanelItem), _
                                  New FrameworkPropertyMetadata(True))

  ''' <summary>
  ''' The default is False, and a change triggers a re-render so the template can show or hide what
  ''' depends on it.
  ''' </summary>
  Public Shared ReadOnly ShowIsContentEnabledProperty As DependencyProperty = _
      DependencyProperty.Register("ShowIsContentEnabled", _
                                  GetType(Boolean), _
                                  GetType(MultiExpandPanelItem), _
                                  New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.AffectsRender))


  ''' <summary>
  ''' The number of Validation errors for the bound tab item
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared ReadOnly PageValidationErrorCountProperty As DependencyProperty =
    DependencyProperty.Register("PageValidationErrorCount",
                                GetType(Integer),
                                GetType(MultiExpandPanelItem),
                                New FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.AffectsRender))

  ''' <summary>
  ''' Designates padding for the content presenter, used to handle the special case if where you want the header (toggle button) of the multi panel to 
  ''' be flush against the edge of the panel.
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared ReadOnly ContentPaddingProperty As DependencyProperty =
    DependencyProperty.Register("ContentPadding",
                                GetType(Thickness),
                                GetType(MultiExpandPanelItem),
                                New FrameworkPropertyMetadata(New Thickness(4), FrameworkPropertyMetadataOptions.AffectsRender))

  ''' <summary>
  ''' The default is Auto; the value is only stored here for the template to use.
  ''' </summary>
  Public Shared ReadOnly VerticalScrollBarVisibilityProperty As DependencyProperty = _
    DependencyProperty.Register("VerticalScrollBarVisibility", _
                                GetType(ScrollBarVisibility), _
                                GetType(MultiExpandPanelItem), _
                                New PropertyMetadata(ScrollBarVisibility.Auto))

  ''' <summary>
  ''' The default is Hidden, unlike the vertical property's default of Auto.
  ''' </summary>
  Public Shared ReadOnly HorizontalScrollBarVisibilityProperty As DependencyProperty = _
    DependencyProperty.Register("HorizontalScrollBarVisibility", _
                                GetType(ScrollBarVisibility), _
                                GetType(MultiExpandPanelItem), _
                                New PropertyMetadata(ScrollBarVisibility.Hidden))
#End Region

End Class
