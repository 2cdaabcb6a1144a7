Friend Class FamilyCommunicationControl

End Class
