Friend Class ManageCommunicationQueue

End Class
