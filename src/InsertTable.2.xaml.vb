Friend Class InsertTable

End Class
