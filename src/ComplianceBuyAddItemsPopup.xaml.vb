Imports System.Windows.Controls

Partial Public Class ComplianceBuyAddItemsPopupView
    Inherits UserControl

End Class

''' <summary>
''' Declares no members, and unlike the view class above, inherits only Object.
''' </summary>
Public Class ComplianceBuyAddItemsPopup

End Class
