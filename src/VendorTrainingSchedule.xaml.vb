Imports Tormevo.Clinic.Core
Imports Tormevo.Clinic.Model.Common

Public Class VendorTrainingSchedule
    Inherits ViewBase

    ''' <summary>
    ''' The XAML, including the Results grid, loads when InitializeComponent runs.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
