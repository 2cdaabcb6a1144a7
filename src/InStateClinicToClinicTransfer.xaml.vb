' Code-behind view whose constructor only loads its paired XAML layout through
' InitializeComponent.
Partial Public Class InStateClinicToClinicTransfer
    Inherits ViewBase

#Region "Constructor"

    Public Sub New()

        InitializeComponent()

    End Sub

#End Region
End Class
