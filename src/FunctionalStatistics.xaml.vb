Partial Public Class FunctionalStatistics
    Inherits Tormevo.Clinic.View.ViewBase

End Class
