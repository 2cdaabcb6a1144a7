''' <summary>
''' A plain popup frame: shows its content through its template (PopupContainer's resources hold
''' PopupWrapperStandardTemplate, written for this type).
''' </summary>
Public Class PopupNeu
    Inherits ContentControl
End Class
