Friend Class FinanceCommunicationControl

End Class
