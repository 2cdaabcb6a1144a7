Imports Tormevo.Clinic.Core
Imports Tormevo.Clinic.Model.Common

Public Class VendorAuthorizationTrainingSchedule
    Inherits ViewBase

    ''' <summary>
    ''' The Results wrapper exists only once InitializeComponent has run.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
