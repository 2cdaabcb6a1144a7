Partial Public Class DefineParticipationGrowthForecastComponent
    Inherits ViewBase
End Class
