Partial Public Class DualParticipationDetail
	Inherits ViewBase
End Class
