Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for CaseFileClose.xaml
''' </summary>
Partial Public Class CaseFileCloseView
   Inherits ViewBase
End Class

Public Class CaseFileClose

End Class
