Public Partial Class InsertTable

End Class
