Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Represents a selectable item in a Clock control
''' </summary>
Public Class ClockItem
    Inherits ContentControl
    Dim IsInvariantCulture As Boolean = False
    Private time As TimeSpan
    Private parentCtrl As TimePickerControl
    Public Sub New(ByVal content As TimeSpan, ByVal _Culture As System.Globalization.CultureInfo, ByVal parent As TimePickerControl)
        ' _Culture must not be Nothing.
        If _Culture.Equals(System.Globalization.CultureInfo.InvariantCulture) Then IsInvariantCulture = True

        time = content

        parentCtrl = parent

        ' Adding to DateTime.MinValue lets the culture's short time pattern format the TimeSpan.
        ' 13:30 shows as "13:30 " under the invariant culture, with the trailing space. A negative
        ' time throws, and one of 24 hours or more shows only its time of day.
        Me.Content = String.Format(_Culture, "{0:t}", DateTime.MinValue.Add(time)) & If(IsInvariantCulture, " ", String.Empty)

        AddHandler MouseLeftButtonUp, AddressOf OnMouseLeftButtonUp
        ' Both press and release call the same handler, so one click calls SetSelectedTime twice,
        ' and selection already happens on press.
        AddHandler MouseLeftButtonDown, AddressOf OnMouseLeftButtonUp

        AddHandler MouseEnter, AddressOf OnMouseEnter
        AddHandler MouseLeave, AddressOf OnMouseLeave

        AddHandler GotFocus, AddressOf OnGotFocus
        AddHandler LostFocus, AddressOf OnLostFocus

    End Sub


    ''' <summary>
    '''     The key needed set a read-only property.
    '''     This DP is set to readonly to force a user to place the item inside a container/panel
    '''     Otherwise, focus visual is not shown properly for unselected item
    ''' </summary>
    Private Shared ReadOnly IsFocusedPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsFocused", GetType(Boolean), GetType(ClockItem), New PropertyMetadata(False, AddressOf OnIsFocusedChanged, Nothing))

    ''' <summary>
    '''     Represents a property that gets a value indicating whether the control has focus.
    ''' </summary>
    <DefaultValue(False), Browsable(False)>
    Public Property IsFocused As Boolean
        Get
            Return CBool(GetValue(IsFocusedPropertyKey.DependencyProperty))
        End Get
        Friend Set(ByVal value As Boolean)
            ' Only code in this assembly can set it. A change runs OnIsFocusedChanged, which
            ' refreshes the visual state.
            SetValue(IsFocusedPropertyKey, value)
        End Set
    End Property

    ''' <summary>
    '''     When selected, represents a property that gets or sets a Boolean value indicating if the item is acting as the
    '''     TimePicker's selected value.
    ''' </summary>
    Public Shared ReadOnly IsSelectedProperty As DependencyProperty = DependencyProperty.Register("IsSelected", GetType(Boolean), GetType(ClockItem), New PropertyMetadata(False, AddressOf OnSelectionChanged, Nothing))
    Friend Property IsSelected As Boolean
        Get
            Return CBool(GetValue(IsSelectedProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsSelectedProperty, value)
        End Set
    End Property

    Private m_IsMouseOver As Boolean
    ''' <summary>
    ''' A plain field, not a dependency property, so changing it does not update visuals. Callers
    ''' follow it with GoToState.
    ''' </summary>
    Friend Property IsMouseOver As Boolean
        Get
            Return m_IsMouseOver
        End Get
        Set(ByVal value As Boolean)
            m_IsMouseOver = value
        End Set
    End Property

    ''' <summary>
    '''     This method is invoked when the ApplyTemplate method is called
    '''     or whenever the application's visual tree is processed
    '''     during layout or render passes.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' Visual states can only be applied once the template exists, so the current state is
        ' applied again here.
        GoToState(True)
    End Sub

    Private Shared Sub OnSelectionChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim item As ClockItem = TryCast(d, ClockItem)
        If item IsNot Nothing Then
            ' Assigning the value the property already holds raises no new change callback, so
            ' this does not loop.
            item.IsSelected = CBool(e.NewValue)
        End If
    End Sub
    ''' <summary>
    '''     See IsFocused.
    ''' </summary>
    Private Shared Sub OnIsFocusedChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim timePickerItem As ClockItem = TryCast(sender, ClockItem)

        ' The key is registered on ClockItem, so this callback only runs for ClockItem instances.
        timePickerItem.GoToState(True)
    End Sub

    Private Sub OnGotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        IsFocused = True
    End Sub

    Private Sub OnLostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        IsFocused = False
    End Sub

    Private Sub OnMouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        IsFocused = True
        ' parentCtrl must not be Nothing.
        parentCtrl.SetSelectedTime(time)
    End Sub

    Protected Friend Overridable Sub GoToNormalState()
        ' Clears hover only. Selection and focus stay as they are.
        IsMouseOver = False
        GoToState(True)
    End Sub

    Protected Friend Overridable Sub GoToSelectedState()
        IsSelected = True
        IsFocused = True
        GoToState(True)
    End Sub

    Private Sub OnMouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' A selected item does not switch to the MouseOver state.
        If Not IsSelected Then
            IsMouseOver = True
            GoToState(True)
        End If
    End Sub

    Private Sub OnMouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        GoToNormalState()
    End Sub

    ''' <summary>
    ''' Within a state group the last call wins. A selected item applies Selected, and Focused while
    ''' it has focus, whether or not it is hovered.
    ''' </summary>
    Private Sub GoToState(ByVal useTransitions As Boolean)
        If Not IsMouseOver Then
            VisualStateManager.GoToState(Me, "Normal", useTransitions)
        End If
        If Not IsSelected Then
            VisualStateManager.GoToState(Me, "Unselected", useTransitions)
            VisualStateManager.GoToState(Me, "Unfocused", useTransitions)
        End If

        If IsMouseOver Then
            VisualStateManager.GoToState(Me, "MouseOver", useTransitions)
        End If
        If IsSelected Then
            VisualStateManager.GoToState(Me, "Selected", useTransitions)
            If IsFocused Then
                VisualStateManager.GoToState(Me, "Focused", useTransitions)
            End If
        End If
    End Sub

End Class


Public Class GifImage
    Inherits Image
    ''' <summary>
    '''     _GifDecoder
    ''' </summary>
    Property GifDecoder As Windows.Media.Imaging.GifBitmapDecoder

    ''' <summary>
    '''     _Animation
    ''' </summary>
    Property Animation As Windows.Media.Animation.Int32Animation

    ''' <summary>
    ''' Makes sure the frame animation is started only once, on the first render.
    ''' </summary>
    Private animationIsWorking As Boolean = False

    ''' <summary>
    '''     FrameIndex Dependency Property
    ''' </summary>
    Public Shared ReadOnly FrameIndexProperty As System.Windows.DependencyProperty = System.Windows.DependencyProperty.Register("FrameIndex", GetType(Integer), GetType(GifImage), New System.Windows.UIPropertyMetadata(0, New System.Windows.PropertyChangedCallback(AddressOf ChangingFrameIndex)))

    ''' <summary>
    '''     Gets or sets the FrameIndex property.
    ''' </summary>
    Public Property FrameIndex As Integer
        Get
            Return CInt(Me.GetValue(FrameIndexProperty))
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(FrameIndexProperty, value)
        End Set
    End Property

    Private Shared Sub ChangingFrameIndex(ByVal obj As DependencyObject, ByVal ev As System.Windows.DependencyPropertyChangedEventArgs)
        Dim myGifImage = TryCast(obj, GifImage)
        ' GifDecoder must be set before FrameIndex changes, and the animation must keep values
        ' between 0 and Frames.Count - 1, or indexing throws.
        myGifImage.Source = myGifImage.GifDecoder.Frames(CInt(ev.NewValue))
        myGifImage.InvalidateVisual()
    End Sub

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        MyBase.OnRender(dc)
        If animationIsWorking = False Then
            ' Animation must be assigned before the first render. Passing Nothing removes any
            ' animation, and because the flag is set right after, an Animation assigned later is
            ' never started.
            BeginAnimation(FrameIndexProperty, Animation)
            animationIsWorking = True
        End If
    End Sub

End Class
