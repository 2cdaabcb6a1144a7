Partial Public Class CompareForecastModel
    Inherits ViewBase

End Class
