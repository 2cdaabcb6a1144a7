''' <summary>
''' The automation ids that views give their elements, for UI automation and tests.
''' </summary>
Public NotInheritable Class AutomationIds

    Public Const BannerList As String = "BannerList"
    Public Const CalendarControl As String = "CalendarControl"
    Public Const DaysToSearchBack As String = "DaysToSearchBack"
    Public Const DaysToSearchBackTextBox As String = "DaysToSearchBackTextBox"
    Public Const POPUP As String = "POPUP"
    Public Const POPUP_CONTINUE As String = "POPUP_CONTINUE"
    Public Const POPUP_EXIT As String = "POPUP_EXIT"
    Public Const POPUP_GO_BACK As String = "POPUP_GO_BACK"
    Public Const POPUP_HOME As String = "POPUP_HOME"
    Public Const POPUP_PRINT As String = "POPUP_PRINT"

End Class
