Imports Tormevo.Clinic.ViewModel
''' <summary>
''' Shows only the Pre Screen label and declares no bindings.
''' </summary>
Public Class VendorPreScreenView
    Inherits ViewBase

     Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
