Partial Public Class AttendanceConfirmationView
    Inherits ViewBase
End Class
