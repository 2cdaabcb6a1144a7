''' <summary>
''' The settings of a TypeAheadComboBox that views set in markup: the member typing matches against,
''' whether its typing box takes focus, whether typing is allowed, and the highlight colour.
''' </summary>
Partial Public Class TypeAheadComboBox

#Region " Markup settings "
    Public Shared ReadOnly TypeAheadProperty As DependencyProperty = DependencyProperty.Register("TypeAhead", GetType(String), GetType(TypeAheadComboBox), New PropertyMetadata(Nothing, AddressOf OnTypeAheadChanged))

    ''' <summary>The member of the items that typing matches against.</summary>
    Public Property TypeAhead As String
        Get
            Return CStr(GetValue(TypeAheadProperty))
        End Get
        Set(value As String)
            SetValue(TypeAheadProperty, value)
        End Set
    End Property

    Private Shared Sub OnTypeAheadChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        TextSearch.SetTextPath(DirectCast(d, TypeAheadComboBox), CStr(e.NewValue))
    End Sub

    Public Shared ReadOnly IsFocusableTextBoxProperty As DependencyProperty = DependencyProperty.Register("IsFocusableTextBox", GetType(Boolean), GetType(TypeAheadComboBox), New PropertyMetadata(True, AddressOf OnIsFocusableTextBoxChanged))

    ''' <summary>Whether the typing box of the template takes the focus.</summary>
    Public Property IsFocusableTextBox As Boolean
        Get
            Return CBool(GetValue(IsFocusableTextBoxProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsFocusableTextBoxProperty, value)
        End Set
    End Property

    Private Shared Sub OnIsFocusableTextBoxChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim combo As TypeAheadComboBox = DirectCast(d, TypeAheadComboBox)
        combo.ApplyTextBoxFocusable()
        RemoveHandler combo.Loaded, AddressOf combo.OnLoadedApplyTextBoxFocusable
        AddHandler combo.Loaded, AddressOf combo.OnLoadedApplyTextBoxFocusable
    End Sub

    Private Sub OnLoadedApplyTextBoxFocusable(sender As Object, e As RoutedEventArgs)
        ApplyTextBoxFocusable()
    End Sub

    ''' <summary>Gives the template's typing box the focusable setting, once the template is there.</summary>
    Private Sub ApplyTextBoxFocusable()
        Dim box As TextBox = If(Template Is Nothing, Nothing, TryCast(Template.FindName("PART_EditableTextBox", Me), TextBox))
        If box IsNot Nothing Then box.Focusable = IsFocusableTextBox
    End Sub

    Public Shared ReadOnly AllowTypeProperty As DependencyProperty = DependencyProperty.Register("AllowType", GetType(Boolean), GetType(TypeAheadComboBox), New PropertyMetadata(True, AddressOf OnAllowTypeChanged))

    ''' <summary>False leaves only picking from the list: the typing box is read-only.</summary>
    Public Property AllowType As Boolean
        Get
            Return CBool(GetValue(AllowTypeProperty))
        End Get
        Set(value As Boolean)
            SetValue(AllowTypeProperty, value)
        End Set
    End Property

    Private Shared Sub OnAllowTypeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, TypeAheadComboBox).IsReadOnly = Not CBool(e.NewValue)
    End Sub

    Public Shared ReadOnly HighlightColorProperty As DependencyProperty = DependencyProperty.Register("HighlightColor", GetType(Brush), GetType(TypeAheadComboBox), New PropertyMetadata(Nothing, AddressOf OnHighlightColorChanged))

    ''' <summary>The brush of the highlighted item of the drop-down.</summary>
    Public Property HighlightColor As Brush
        Get
            Return DirectCast(GetValue(HighlightColorProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(HighlightColorProperty, value)
        End Set
    End Property

    Private Shared Sub OnHighlightColorChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, TypeAheadComboBox).Resources(SystemColors.HighlightBrushKey) = e.NewValue
    End Sub
#End Region

End Class
