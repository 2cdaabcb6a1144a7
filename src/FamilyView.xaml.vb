Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows
Imports Tormevo.Clinic.ViewModel

''' <summary>
''' Interaction logic for FamilyView.xaml
''' </summary>
Partial Public Class FamilyView
    Inherits ViewBase

End Class
