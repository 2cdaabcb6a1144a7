Imports Tormevo.Clinic.ViewModel
''' <summary>
''' XAML links to this class by x:Class, not by the file name VendorLabVisit.
''' </summary>
Public Class LabViewPage
    Inherits ViewBase

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
