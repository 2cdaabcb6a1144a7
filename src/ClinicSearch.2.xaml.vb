Friend Class ClinicSearch

End Class
