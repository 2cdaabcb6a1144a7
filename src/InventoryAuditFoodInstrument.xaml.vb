''' <summary>
''' ViewBase-derived view whose constructor loads the content declared in its paired XAML file.
''' </summary>
Public Class InventoryAuditFoodInstrumentView
    Inherits Tormevo.Clinic.View.ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
