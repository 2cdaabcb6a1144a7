Imports System.Windows.Controls

Partial Public Class AppUserSearchControl
    Inherits UserControl
End Class
