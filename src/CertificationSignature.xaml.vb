Partial Public Class CertificationSignatureView

End Class
