''' <summary>
''' The time picker under the name the time range selector and style samples use.
''' </summary>
Public Class TimePicker
    Inherits TimePickerControl
End Class
