Partial Friend Class SendEmailPopup
End Class
