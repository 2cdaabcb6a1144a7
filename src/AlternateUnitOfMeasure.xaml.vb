Imports System.Windows.Controls

Partial Public Class AlternateUnitOfMeasure
    Inherits UserControl

End Class
