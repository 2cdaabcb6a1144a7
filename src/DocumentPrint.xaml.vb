Imports System.Windows.Controls

Partial Public Class DocumentPrintView
    Inherits UserControl

End Class

''' <summary>
''' Declares no members and has no base type, separate from DocumentPrintView.
''' </summary>
Public Class DocumentPrint

End Class
