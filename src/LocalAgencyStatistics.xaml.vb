Partial Public Class LocalAgencyStatisticsControl
    Inherits ViewBase
End Class
