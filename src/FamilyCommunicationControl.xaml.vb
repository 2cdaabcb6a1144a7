Imports System.Windows.Controls

Partial Public Class FamilyCommunicationControl
    Inherits UserControl

End Class
