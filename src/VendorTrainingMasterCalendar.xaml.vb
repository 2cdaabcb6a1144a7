Partial Public Class VendorTrainingMasterCalendar
    Inherits View.ViewBase
End Class
