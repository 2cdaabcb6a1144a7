Friend Class FunctionalAreaPopup

End Class
