Imports System.Windows.Controls

Partial Public Class LabScanSelectionPanel
    Inherits UserControl
End Class
