''' <summary>
''' Declares the ComplianceBuy class here without any fields, properties or methods.
''' </summary>
Public Class ComplianceBuy

End Class
