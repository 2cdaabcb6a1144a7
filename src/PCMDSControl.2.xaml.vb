Friend Class PCMDSControl

End Class
