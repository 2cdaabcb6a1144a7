''' <summary>
''' Class holding code-behind for the ReplaceLevelCode XAML view.
''' </summary>
Public Class ReplaceLevelCode

End Class
