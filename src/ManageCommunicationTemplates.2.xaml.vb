Friend Class ManageCommunicationTemplates

End Class
