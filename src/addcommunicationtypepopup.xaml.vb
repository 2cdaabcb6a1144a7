Public Partial Class AddCommunicationTypePopupControl

End Class
