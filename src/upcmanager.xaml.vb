Public Partial Class UPCManager

End Class
