''' <summary>
''' Whether the typing box of a TypeAheadComboBox takes keyboard focus (DefinePeerGroup.xaml sets
''' it); False leaves the box to the mouse and the drop-down.
''' </summary>
Partial Public Class TypeAheadComboBox

    Public Shared ReadOnly IsFocusableTextBoxProperty As DependencyProperty = DependencyProperty.Register("IsFocusableTextBox", GetType(Boolean), GetType(TypeAheadComboBox), New PropertyMetadata(True, AddressOf OnIsFocusableTextBoxChanged))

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

End Class
