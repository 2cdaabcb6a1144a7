''' <summary>
''' The member of the items that typing matches against (the slot template's staff lists).
''' </summary>
Partial Public Class TypeAheadComboBox

    Public Shared ReadOnly TypeAheadProperty As DependencyProperty = DependencyProperty.Register("TypeAhead", GetType(String), GetType(TypeAheadComboBox), New PropertyMetadata(Nothing, AddressOf OnTypeAheadChanged))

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

End Class
