''' <summary>
''' Who created and who last changed a record, and when; its DataContext is an AuditDetails view
''' model (the audit button of a PopupContainer shows it).
''' </summary>
Partial Public Class AuditDetails
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
