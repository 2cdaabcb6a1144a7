Friend Class JournalTransactionCommunications

End Class
