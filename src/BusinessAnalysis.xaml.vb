''' <summary>
''' Declares the LabView class here without any fields, properties or methods.
''' </summary>
Public Class LabView

End Class
