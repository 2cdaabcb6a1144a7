''' <summary>
''' A read-only results grid that builds its columns from the items it is given.
''' </summary>
Public Class DataGridWrapper
    Inherits DataGrid

    Public Sub New()
        IsReadOnly = True
        AutoGenerateColumns = True
    End Sub

End Class
