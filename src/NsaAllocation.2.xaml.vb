Public Class NsaAllocation

End Class
