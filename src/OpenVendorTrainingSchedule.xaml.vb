Imports Tormevo.Clinic.Core
Imports Tormevo.Clinic.Model.Common

Public Class OpenVendorTrainingSchedule
    Inherits ViewBase

    ''' <summary>
    ''' InitializeComponent creates the Results grid declared in the XAML for this view.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
