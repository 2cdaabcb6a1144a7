''' <summary>
''' cboCategory and cboSubcategory are only set once the constructor calls InitializeComponent.
''' </summary>
Public Class VendorRiskAnalysisFISettingsView

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
