Imports System.Windows.Controls

''' <summary>
'''   Interaction logic for IssuedFormula.xaml
''' </summary>
Partial Public Class IssuedFormulaView
   Inherits ViewBase
End Class

Public Class IssuedFormula

End Class
