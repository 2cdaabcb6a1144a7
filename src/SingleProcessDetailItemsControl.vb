''' <summary>
''' The steps of a process (Details of the process detail's data context), one a line.
''' </summary>
Public Class SingleProcessDetailItemsControl
    Inherits ItemsControl

    Public Sub New()
        SetBinding(ItemsSourceProperty, New Binding("Details"))
    End Sub

End Class
