''' <summary>
''' Public class declaring no fields, properties or methods of its own.
''' </summary>
Public Class ManageCYRENOR

End Class
