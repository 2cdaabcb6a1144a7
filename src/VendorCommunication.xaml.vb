''' <summary>
''' x:Name generates fields here for cboTemplates and cboSentByLevel.
''' </summary>
Public Class VendorCommunicationView

End Class
