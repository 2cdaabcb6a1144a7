''' <summary>
''' A resource that holds the data context of the element whose resources declare it (DataSource
''' bound to {Binding}), so that elements outside the visual tree (columns, tool tips, menus) can
''' bind to it through StaticResource.
''' </summary>
Public Class DataContextProxy
    Inherits Freezable

    Public Shared ReadOnly DataSourceProperty As DependencyProperty = DependencyProperty.Register("DataSource", GetType(Object), GetType(DataContextProxy))

    Public Property DataSource As Object
        Get
            Return GetValue(DataSourceProperty)
        End Get
        Set(value As Object)
            SetValue(DataSourceProperty, value)
        End Set
    End Property

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New DataContextProxy()
    End Function
End Class
