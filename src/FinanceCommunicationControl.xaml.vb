Imports System.Windows.Controls

Partial Public Class FinanceCommunicationControl
    Inherits UserControl

End Class
