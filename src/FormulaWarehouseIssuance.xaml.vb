Partial Public Class FormulaWarehouseIssuance

End Class
