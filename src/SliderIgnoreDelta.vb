Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Threading

''' ---------------------------------------------------------------------------------
''' <summary>
''' The built in Slider Control will let us cache the control but will make a call
''' to the callback for every Delta when the slider is being dragged.  This prevents 
''' you from altering the results in mid flight.  This version of the control will
''' stop the control from broadcasting changes but everytime the Delta is crossed.
''' </summary>
''' ---------------------------------------------------------------------------------
Public Class SliderIgnoreDelta
    Inherits Slider

    Private _autoToolTip As ToolTip

    ''' <summary>
    ''' True from drag start until drag completion. This lets a binder hold back work on Value until
    ''' the drag ends.
    ''' </summary>
    Private Shared ReadOnly IsDraggingProperty As DependencyProperty = DependencyProperty.Register("IsDragging", GetType(Boolean), GetType(SliderIgnoreDelta))


    Public Property IsDragging() As Boolean
        Get
            Return GetValue(IsDraggingProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsDraggingProperty, value)
        End Set
    End Property


    ' Using a DependencyProperty as the backing store for ToolTipIndex.  This enables animation, styling, binding, etc...
    Private Shared ReadOnly ToolTipIndexProperty As DependencyProperty = DependencyProperty.Register("ToolTipIndex", GetType(Dictionary(Of Integer, String)), GetType(SliderIgnoreDelta), New UIPropertyMetadata(Nothing, AddressOf ToolTipIndexChanged))

    Public Property ToolTipIndex() As Dictionary(Of Integer, String)
        Get
            Return GetValue(ToolTipIndexProperty)
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            SetValue(ToolTipIndexProperty, value)
        End Set
    End Property

    Private Shared Sub ToolTipIndexChanged(sender As DependencyObject, args As DependencyPropertyChangedEventArgs)
    End Sub

    Private Sub OnToolTipIndexChanged(oldValue As Dictionary(Of Integer, String), newValue As Dictionary(Of Integer, String))
    End Sub


    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Called when the Slider Drag begins, not neccessarially when it ends.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Protected Overrides Sub OnThumbDragStarted(e As DragStartedEventArgs)
        ' Base first: when AutoToolTipPlacement is not None, it creates the auto tooltip that
        ' FormatAutoToolTip then rewrites.
        MyBase.OnThumbDragStarted(e)
        IsDragging = True

        FormatAutoToolTip()
    End Sub

    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Every time the thumb location is changed this is called.  We need to update the
    ''' TooltipIndex 
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Protected Overrides Sub OnThumbDragDelta(e As DragDeltaEventArgs)
        ' The base call sets the tooltip to the plain value. Formatting after it replaces that
        ' text with the page preview.
        MyBase.OnThumbDragDelta(e)

        FormatAutoToolTip()
    End Sub

    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' Only called when we stop dragging the slider.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Protected Overrides Sub OnThumbDragCompleted(e As DragCompletedEventArgs)
        MyBase.OnThumbDragCompleted(e)
        ' Clearing IsDragging is the signal for bound listeners to act on the final Value.
        IsDragging = False

    End Sub

    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' If we have been given a dictionary of ToolTip associated with certain index of items
    ''' stored in the ItemsSouce we will use that text as ToolTips instead of the straight 
    ''' index number
    ''' </summary>
    ''' <remarks></remarks>
    ''' ---------------------------------------------------------------------------------
    Private Sub FormatAutoToolTip()
        If AutoTooltip Is Nothing Then Return
        ' if a dictionary to store pagination is here attach the in order to the slider
        If ToolTipIndex IsNot Nothing AndAlso ToolTipIndex.ContainsKey(CInt(Me.Value) - 1) Then
            ' Dictionary keys are zero-based while Value is the 1-based page, so Value 3 reads key
            ' 2. CInt rounds half to even, so 2.5 reads as page 2.
            AutoTooltip.Content = ToolTipIndex(CInt(Me.Value) - 1)       ' Page Provides
        Else
            ' Without a preview for this page, the tooltip shows the page number itself.
            AutoTooltip.Content = CInt(Me.Value)               ' Default to Value
        End If
    End Sub

    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    ''' We only rely on a few private fields of Slider Control, Reflect the securely held 
    ''' to get at them.
    ''' </summary>
    ''' <remarks>No good way to see mouse direction to avoid text feedback flicker,
    ''' this is the best we can do with current Slider Control</remarks>
    ''' ---------------------------------------------------------------------------------
    Private ReadOnly Property AutoTooltip() As ToolTip
        Get
            ' Reads the Slider's private _autoToolTip field by reflection. It stays Nothing until
            ' the base drag start creates it, so the lookup repeats until a value is found, then
            ' that value is cached.
            If _autoToolTip Is Nothing Then
                _autoToolTip = CType((GetType(Slider).GetField("_autoToolTip", BindingFlags.NonPublic Or BindingFlags.Instance)).GetValue(Me), ToolTip)
            End If
            Return _autoToolTip
        End Get
    End Property
End Class
