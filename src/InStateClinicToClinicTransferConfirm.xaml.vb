Imports System.Windows.Controls

''' <summary>
''' Interaction logic for InStateClinicToClinicTransferConfirm.xaml
''' </summary>
Partial Public Class InStateClinicToClinicTransferConfirm
    Inherits UserControl

End Class
