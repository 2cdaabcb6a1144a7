Imports System.Windows.Controls

Partial Public Class WICCategoryProjectionDetail
    Inherits UserControl

End Class
