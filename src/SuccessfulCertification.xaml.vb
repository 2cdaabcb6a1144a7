' A view for successful certification whose constructor only loads its XAML.
Imports System.Windows
Imports System.Windows.Controls

Imports Tormevo.Clinic.ViewModel

Public Class SuccessfulCertificationView
  Inherits ViewBase

#Region "Constructor"
  Public Sub New()
    InitializeComponent()
  End Sub
#End Region

End Class
