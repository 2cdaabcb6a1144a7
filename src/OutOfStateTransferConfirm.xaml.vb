Imports System.Windows.Controls

''' <summary>
''' Interaction logic for OutOfStateTransferConfirm.xaml
''' </summary>
Partial Public Class OutOfStateTransferConfirm
    Inherits UserControl

End Class
