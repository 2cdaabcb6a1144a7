Friend Class LocalAgencyMonitoringResults

End Class
