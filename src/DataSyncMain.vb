Public Class DataSyncMain

End Class
