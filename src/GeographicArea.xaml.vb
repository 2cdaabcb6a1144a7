' User control that loads its markup-defined layout and does nothing else.
Imports Tormevo.Clinic.ViewModel

Partial Public Class GeographicArea
    Inherits UserControl

#Region " Constructor "

    Public Sub New()

        Me.InitializeComponent()

    End Sub

#End Region

End Class
