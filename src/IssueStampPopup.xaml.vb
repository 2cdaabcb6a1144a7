Imports System.Windows.Controls
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

Partial Public Class IssueStampPopup
    Inherits ViewBase
End Class
