Imports System.Windows.Controls
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

''' <summary>
''' Other parts must be Partial and keep Public or omit access.
''' </summary>
Public Class IssueStampPopup


End Class
