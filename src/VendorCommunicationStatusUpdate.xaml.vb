Imports System.Windows.Controls

Partial Public Class VendorCommunicationStatusUpdateView
    Inherits UserControl

End Class
