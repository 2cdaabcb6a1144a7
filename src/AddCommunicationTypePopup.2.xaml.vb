Friend Class AddCommunicationTypePopup

End Class
