Imports System.Windows.Controls

Partial Public Class VendorCommunicationStatusUpdateView
    Inherits UserControl

End Class

''' <summary>
''' Declares no members, and unlike the view above, inherits only Object.
''' </summary>
Public Class VendorCommunicationStatusUpdate

End Class
