Friend Class ReportsMaintenance

End Class
