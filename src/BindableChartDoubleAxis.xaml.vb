Imports System.Windows.Controls

Partial Public Class BindableChartDoubleAxis
    Inherits UserControl
End Class
