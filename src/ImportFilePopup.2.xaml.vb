Public Class ImportFilePopup

End Class
