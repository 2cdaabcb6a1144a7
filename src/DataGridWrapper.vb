''' <summary>A data grid that lists read-only rows, one selected at a time.</summary>
Public Class DataGridWrapper
    Inherits DataGrid

    Public Sub New()
        IsReadOnly = True
        SelectionMode = DataGridSelectionMode.Single
    End Sub

End Class
