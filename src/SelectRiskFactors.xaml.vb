Imports System.Windows.Controls

''' <summary>
''' Interaction logic for SelectRiskFactors.xaml
''' </summary>
Partial Public Class SelectRiskFactorsView
    Inherits UserControl


End Class
