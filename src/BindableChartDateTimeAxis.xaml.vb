Imports System.Windows.Controls

Partial Public Class BindableChartDateTimeAxis
    Inherits UserControl

End Class
