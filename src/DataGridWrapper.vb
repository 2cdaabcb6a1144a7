''' <summary>
''' A read-only list grid: the rows of its ItemsSource, one column a property.
''' </summary>
Public Class DataGridWrapper
    Inherits DataGrid

    Public Sub New()
        IsReadOnly = True
        CanUserAddRows = False
    End Sub

End Class
