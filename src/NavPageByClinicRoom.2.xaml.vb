Public Class NavPageByClinicRoom

End Class
