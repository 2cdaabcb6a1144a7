Public Class InviteTrainingPopup

End Class
