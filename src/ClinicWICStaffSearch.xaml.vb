Partial Public Class ClinicWICStaffSearch

End Class
