Imports System.Windows.Controls

Partial Public Class InventoryAuditSupplierEditor
    Inherits UserControl

End Class
