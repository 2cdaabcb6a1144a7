' Code-behind for this user control; its command handler region is empty.
Option Strict On
Public Class IneligibilityNoticeControl
    Inherits System.Windows.Controls.UserControl

#Region "Command Handlers"

#End Region

End Class
