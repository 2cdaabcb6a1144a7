''' <summary>
''' Declared in the root namespace; the name must not repeat in the project.
''' </summary>
Public Class FormulaSupplier


End Class
