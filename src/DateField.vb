''' <summary>A date entry field: a date picker whose SelectedDate binds two ways.</summary>
Public Class DateField
    Inherits DatePicker
End Class
