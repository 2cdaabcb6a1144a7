Partial Public Class ParentalBmiControlView

End Class
