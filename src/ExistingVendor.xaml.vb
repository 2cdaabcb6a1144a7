' User control whose constructor only loads its layout from the paired markup.
Imports Tormevo.Clinic.ViewModel
Imports System.Windows

Partial Public Class ExistingVendor
    Inherits UserControl

#Region " Constructor "

    Public Sub New()

        Me.InitializeComponent()

    End Sub

#End Region

End Class
