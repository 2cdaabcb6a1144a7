' Hosts arbitrary content inside a templated Callout and keeps the callout's anchor point above or
' below the box. Sizing is decided in MeasureOverride: when both FixedWidth and FixedHeight are
' non-negative the read-only IsFixedSize flag is set and those values are used; otherwise the
' content is measured against the shell page's actual size and the control adopts the content's
' desired size. ArrangeOverride then turns AnchorVerticalHeight, AncorHorizontalPosition and
' IsDropStyle into the Callout's AnchorPoint. OnApplyTemplate must have found the Callout part
' before the first arrange, because ArrangeOverride uses it without a null check.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Microsoft.Expression.Controls

''' <summary>
''' OnApplyTemplate looks both parts up by these exact names, so a template must use the same names
''' for the callout and presenter to be found.
''' </summary>
<TemplatePart(Name:="Part_CalloutControl", Type:=GetType(Microsoft.Expression.Controls.Callout))>
	<TemplatePart(Name:="Part_ContentPresenter", Type:=GetType(ContentPresenter))>
Public Class CalloutContentControl
	Inherits ContentControl

#Region "Member Variables"
#End Region ' Member Variables

	''' <summary>
	''' Set from the template in OnApplyTemplate and stays Nothing if the template has no matching
	''' Callout part.
	''' </summary>
	Public CalloutControl As Callout
	Public Part_ContentPresenter As ContentPresenter

	Public Shared ReadOnly AdornedHorizontalAlignmentProperty As _
	DependencyProperty = DependencyProperty.Register("AdornedHorizontalAlignment", GetType(AdornedHorizontalAlignments), GetType(CalloutContentControl), New PropertyMetadata(AdornedHorizontalAlignments.Left))

	Public Shared ReadOnly AdornedVerticalAlignmentProperty As _
	DependencyProperty = DependencyProperty.Register("AdornedVerticalAlignment", GetType(AdornedVerticalAlignments), GetType(CalloutContentControl), New PropertyMetadata(AdornedVerticalAlignments.BottomDocked))

	''' <summary>
	''' Distance from the box edge to the anchor tip in the same units as Height; AffectsArrange
	''' means a change recomputes the anchor.
	''' </summary>
	Public Shared ReadOnly AnchorVerticalHeightProperty As _
	DependencyProperty = DependencyProperty.Register("AnchorVerticalHeight", GetType(Double), GetType(CalloutContentControl), New FrameworkPropertyMetadata(CType(10, Double), FrameworkPropertyMetadataOptions.AffectsArrange))

	''' <summary>
	''' Used unchanged as the X of AnchorPoint, so it is a fraction of the width: 0.1 puts the tip a
	''' tenth of the way across.
	''' </summary>
	Public Shared ReadOnly AncorHorizontalPositionProperty As _
	DependencyProperty = DependencyProperty.Register("AncorHorizontalPosition", GetType(Double), GetType(FrameworkElement), New FrameworkPropertyMetadata(0.1, FrameworkPropertyMetadataOptions.AffectsArrange))

	''' <summary>
	''' True puts the anchor above the top edge and False puts it below the bottom edge, as computed
	''' in ArrangeOverride.
	''' </summary>
	Public Shared ReadOnly IsDropStyleProperty As _
	DependencyProperty = DependencyProperty.Register("IsDropStyle", GetType(Boolean), GetType(CalloutContentControl), New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.AffectsArrange))

	

	Public Sub New()
		MyBase.New()
	End Sub

	Public Property AdornedHorizontalAlignment() As AdornedHorizontalAlignments
		Get
			Return DirectCast(GetValue(AdornedHorizontalAlignmentProperty), AdornedHorizontalAlignments)
		End Get
		Set(value As AdornedHorizontalAlignments)
			Call SetValue(AdornedHorizontalAlignmentProperty, value)
		End Set
	End Property


	Public Property AdornedVerticalAlignment() As AdornedVerticalAlignments
		Get
			Return DirectCast(GetValue(AdornedVerticalAlignmentProperty), AdornedVerticalAlignments)
		End Get
		Set(value As AdornedVerticalAlignments)
			Call SetValue(AdornedVerticalAlignmentProperty, value)
		End Set
	End Property

	Public Property AnchorVerticalHeight() As Double
		Get
			Return DirectCast(GetValue(AnchorVerticalHeightProperty), Double)
		End Get
		Set(value As Double)
			Call SetValue(AnchorVerticalHeightProperty, value)
		End Set
	End Property


	Public Property AncorHorizontalPosition() As Double
		Get
			Return DirectCast(GetValue(AncorHorizontalPositionProperty), Double)
		End Get
		Set(value As Double)
			Call SetValue(AncorHorizontalPositionProperty, value)
		End Set
	End Property

	Public Property IsDropStyle() As Boolean
		Get
			Return DirectCast(GetValue(IsDropStyleProperty), Boolean)
		End Get
		Set(value As Boolean)
			Call SetValue(IsDropStyleProperty, value)
		End Set
	End Property

	Private m_DropStyleMultiplier As Integer = -1


	''' <summary>
	''' The default RoutedCommand is created once in the metadata, so every instance that keeps the
	''' default shares that one command object.
	''' </summary>
	Public Shared ReadOnly CloseAdornerCommandProperty As _
	DependencyProperty = DependencyProperty.Register("CloseAdornerCommand", GetType(ICommand), GetType(CalloutContentControl), New PropertyMetadata(New RoutedCommand))

	Public Property CloseAdornerCommand() As ICommand
		Get
			Return GetValue(CloseAdornerCommandProperty)
		End Get
		Set(value As ICommand)
			Call SetValue(CloseAdornerCommandProperty, value)
		End Set
	End Property

	''' <summary>
	''' Only the FixedWidth and FixedHeight callbacks write this through the private key; it is True
	''' only when both are non-negative.
	''' </summary>
	Private Shared ReadOnly IsFixedSizePropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(NameOf(IsFixedSize), GetType(Boolean), GetType(CalloutContentControl), New FrameworkPropertyMetadata(False))
	Public Shared ReadOnly IsFixedSizeProperty As DependencyProperty = IsFixedSizePropertyKey.DependencyProperty
	Public ReadOnly Property IsFixedSize As Boolean
		Get
			Return GetValue(IsFixedSizeProperty)
		End Get
	End Property

	''' <summary>
	''' A negative value, including the default -1, means no fixed height.
	''' </summary>
	Public Shared ReadOnly FixedHeightProperty As DependencyProperty = _
	DependencyProperty.Register("FixedHeight", GetType(Double), GetType(CalloutContentControl), New FrameworkPropertyMetadata(CType(-1, Double), FrameworkPropertyMetadataOptions.AffectsMeasure, New PropertyChangedCallback(AddressOf OnFixedHeightChanged)))
	Public Property FixedHeight As Double
		Get
			Return DirectCast(GetValue(FixedHeightProperty), Double)
		End Get
		Set(value As Double)
			Call SetValue(FixedHeightProperty, value)
		End Set
	End Property
	Public Shared Sub OnFixedHeightChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
		Dim callout = TryCast(d, CalloutContentControl)
		If callout Is Nothing Then Return
		callout.OnFixedHeightChanged(e)
	End Sub
	''' <summary>
	''' For example, setting FixedWidth = 200 and then FixedHeight = 100 leaves IsFixedSize False
	''' after the first change, because FixedHeight is still -1. After the second change it is True
	''' and Height becomes 100. Width is applied here only when FixedWidth itself changes.
	''' </summary>
	Public Sub OnFixedHeightChanged(e As DependencyPropertyChangedEventArgs)
		If CDbl(e.NewValue) < 0 Then
			SetValue(IsFixedSizePropertyKey, False)
		Else
			If FixedWidth < 0 Then
				SetValue(IsFixedSizePropertyKey, False)
			Else
				SetValue(IsFixedSizePropertyKey, True)
				Height = CDbl(e.NewValue)
			End If
		End If
	End Sub

	Public Shared ReadOnly FixedWidthProperty As DependencyProperty = _
		DependencyProperty.Register("FixedWidth", GetType(Double), GetType(CalloutContentControl), New FrameworkPropertyMetadata(CType(-1, Double), FrameworkPropertyMetadataOptions.AffectsArrange, New PropertyChangedCallback(AddressOf OnFixedWidthChanged)))
	Public Property FixedWidth As Double
		Get
			Return DirectCast(GetValue(FixedWidthProperty), Double)
		End Get
		Set(value As Double)
			Call SetValue(FixedWidthProperty, value)
		End Set
	End Property
	Public Shared Sub OnFixedWidthChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
		Dim callout = TryCast(d, CalloutContentControl)
		If callout Is Nothing Then Return
		callout.OnFixedWidthChanged(e)
	End Sub
	Public Sub OnFixedWidthChanged(e As DependencyPropertyChangedEventArgs)
		If CDbl(e.NewValue) < 0 Then
			SetValue(IsFixedSizePropertyKey, False)
		Else
			If FixedHeight < 0 Then
				SetValue(IsFixedSizePropertyKey, False)
			Else
				SetValue(IsFixedSizePropertyKey, True)
				Width = CDbl(e.NewValue)
			End If
		End If
	End Sub

	''' <summary>
	''' Nothing when Content is not a FrameworkElement, such as a plain string.
	''' </summary>
	Protected ReadOnly Property ContentElement As FrameworkElement
		Get
			Return TryCast(Content, FrameworkElement)
		End Get
	End Property

	Public Overrides Sub OnApplyTemplate()
		MyBase.OnApplyTemplate()
		Part_ContentPresenter = TryCast(Template.FindName("Part_ContentPresenter", Me), ContentPresenter)
		CalloutControl = TryCast(Template.FindName("Part_CalloutControl", Me), Callout)
	End Sub

	''' <summary>
	''' In fixed mode the returned size is exactly FixedWidth by FixedHeight, whatever the incoming
	''' constraint.
	''' </summary>
	Protected Overrides Function MeasureOverride(constraint As Size) As Size

		If IsFixedSize Then
			constraint = New Size(FixedWidth, FixedHeight)
			If ContentElement IsNot Nothing Then
				ContentElement.InvalidateMeasure()
				ContentElement.Measure(constraint)
			End If
			MyBase.MeasureOverride(constraint)
			Return constraint
		Else
			If TypeOf Content Is FrameworkElement Then
				Dim e As FrameworkElement = Content
				e.InvalidateMeasure()
				' The available size comes from the shell page, not the incoming constraint, so
				' content can ask for up to the page's full size.
				e.Measure(New Size(ShellPage.CurrentPage.ActualWidth, ShellPage.CurrentPage.ActualHeight))
				constraint = e.DesiredSize

				' Writing Height and Width here fixes the control to the content's desired size;
				' ArrangeOverride later divides by this Height.
				Me.Height = constraint.Height
				Me.Width = constraint.Width

				Return MyBase.MeasureOverride(constraint)
			Else
				Return MyBase.MeasureOverride(constraint)

			End If
		End If

	End Function

	Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size

		If IsFixedSize Then
			' Two units are added to each fixed dimension during arrange, so the arranged box is
			' slightly larger than the size returned from measure.
			Height = FixedHeight + 2
			Width = FixedWidth + 2
		End If

		Dim AnchorY As Double = 0.0

		' With AnchorVerticalHeight 10 and Height 100, drop style gives AnchorY = -0.1, a tenth of
		' the height above the top, and non-drop gives 1.1, below the bottom. A height of 0 puts
		' the tip on the edge itself.
		If IsDropStyle Then
			If AnchorVerticalHeight = 0 Then
				AnchorY = 0
			Else
				AnchorY = (-(AnchorVerticalHeight / Me.Height))
			End If
		Else
			If AnchorVerticalHeight = 0 Then
				AnchorY = 1
			Else
				AnchorY = (1 + AnchorVerticalHeight / Me.Height)
			End If
		End If
		CalloutControl.AnchorPoint = New Point(AncorHorizontalPosition, AnchorY)

		Return MyBase.ArrangeOverride(arrangeBounds)

	End Function


End Class
