Public Class DocumentPrint

End Class
