Partial Public Class ImportFilePopupView
    Inherits Windows.Controls.UserControl
End Class

''' <summary>
''' Has no members and no base type; ImportFilePopupView above derives from UserControl, not from
''' this class.
''' </summary>
Public Class ImportFilePopup

End Class
