''' <summary>
''' Shows only the Risk Result Page label and declares no bindings.
''' </summary>
Public Class VendorRiskAnalysisView
    Inherits ViewBase

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
