Friend Class ManageCommunicationTypes

End Class
