Imports Tormevo.Clinic.Core
Imports Tormevo.Clinic.Model.Common

Public Class MaintainInventoryPackageType
    ''' <summary>
    ''' The named fields, such as UPCDescription and PackageType, exist only after
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
