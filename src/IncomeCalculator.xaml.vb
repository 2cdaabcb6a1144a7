Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows
Imports Tormevo.Clinic.ViewModel

''' <summary>
''' Interaction logic for IncomeCalculator.xaml
''' </summary>
Partial Public Class IncomeCalculator
    Inherits ViewBase
  

End Class
