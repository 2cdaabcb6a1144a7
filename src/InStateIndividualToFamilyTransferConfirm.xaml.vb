Imports System.Windows.Controls

''' <summary>
''' Interaction logic for InStateIndividualToFamilyTransferConfirm.xaml
''' </summary>
Partial Public Class InStateIndividualToFamilyTransferConfirm
    Inherits UserControl

End Class
