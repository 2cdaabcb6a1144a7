Public Class VendorComplaintView

    ''' <summary>
    ''' grdVendorCompliants is only assigned by this call, so use it afterwards.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
