Public Class CaseFileClose

End Class
