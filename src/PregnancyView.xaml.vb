Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows
Imports Tormevo.Clinic.ViewModel

''' <summary>
''' Interaction logic for PregnancyView.xaml
''' </summary>
Partial Public Class PregnancyView
    Inherits ViewBase
End Class
