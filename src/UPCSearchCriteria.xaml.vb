Partial Public Class UPCSearchCriteria

End Class
