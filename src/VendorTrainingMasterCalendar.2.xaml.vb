Public Class VendorTrainingMasterCalendar

End Class
