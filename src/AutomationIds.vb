''' <summary>
''' The automation ids that views give their elements, for UI automation and tests.
''' </summary>
Public NotInheritable Class AutomationIds

    Public Const BannerList As String = "BannerList"
    Public Const CalendarControl As String = "CalendarControl"
    Public Const DaysToSearchBack As String = "DaysToSearchBack"
    Public Const DaysToSearchBackTextBox As String = "DaysToSearchBackTextBox"
    Public Const POPUP As String = "POPUP"

End Class
