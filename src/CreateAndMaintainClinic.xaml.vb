Imports System.Windows.Controls

Partial Public Class CreateAndMaintainClinicView
    Inherits ViewBase
    ''' <summary>
    ''' Telephone and the three check boxes exist only after InitializeComponent.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

End Class
