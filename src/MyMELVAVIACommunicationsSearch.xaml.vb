Partial Public Class MyMELVAVIACommunicationsSearch
    Inherits ViewBase

End Class
