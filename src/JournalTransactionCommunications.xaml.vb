Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for JournalTransactionCommunications.xaml
''' </summary>
Partial Public Class JournalTransactionCommunications
   Inherits UserControl
End Class
