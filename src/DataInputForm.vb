''' <summary>
''' A group of input fields under a header: GroupHeader is shown as the header and GroupBody as
''' the fields; the group opens and closes like an expander and starts open.
''' </summary>
Public Class DataInputForm
    Inherits Expander

    Public Shared ReadOnly GroupHeaderProperty As DependencyProperty = DependencyProperty.Register("GroupHeader", GetType(Object), GetType(DataInputForm), New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DataInputForm).Header = e.NewValue))
    Public Shared ReadOnly GroupBodyProperty As DependencyProperty = DependencyProperty.Register("GroupBody", GetType(Object), GetType(DataInputForm), New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DataInputForm).Content = e.NewValue))

    Public Sub New()
        IsExpanded = True
    End Sub

    Public Property GroupHeader As Object
        Get
            Return GetValue(GroupHeaderProperty)
        End Get
        Set(value As Object)
            SetValue(GroupHeaderProperty, value)
        End Set
    End Property

    Public Property GroupBody As Object
        Get
            Return GetValue(GroupBodyProperty)
        End Get
        Set(value As Object)
            SetValue(GroupBodyProperty, value)
        End Set
    End Property

End Class
