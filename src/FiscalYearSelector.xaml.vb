Imports System.Windows.Controls

Partial Public Class FiscalYearSelector
    Inherits UserControl

End Class
