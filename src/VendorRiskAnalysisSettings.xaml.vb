Partial Public Class VendorRiskAnalysisSettingsView
    Inherits System.Windows.Controls.UserControl

End Class
