Imports System.Windows.Controls

Partial Public Class AlertBox
    Inherits Button
End Class
