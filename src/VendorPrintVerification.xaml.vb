Imports Tormevo.Framework.Characteristics

Partial Public Class VendorPrintVerificationView
    Inherits System.Windows.Controls.UserControl

End Class
