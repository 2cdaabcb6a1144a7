Partial Public Class ManageAppointmentTypes
    Inherits View.ViewBase

End Class
