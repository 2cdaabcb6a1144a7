Imports Tormevo.Clinic.ViewModel

Partial Public Class DefinePeerGroupView
    Inherits ViewBase

#Region " Constructors "

    Public Sub New()

        ' Loads the layout and assigns cboGeographicArea; don't reference it before this call.
        Me.InitializeComponent()

    End Sub

#End Region

End Class
