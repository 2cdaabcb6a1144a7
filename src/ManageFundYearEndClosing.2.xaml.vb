Friend Class ManageFundYearEndClosing

End Class
