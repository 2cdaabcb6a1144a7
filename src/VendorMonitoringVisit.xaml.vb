Imports Tormevo.Framework.BaseClasses
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports Tormevo.Clinic.Model.Common
Partial Public Class VendorMonitoringVisitView
    Inherits ViewBase

End Class
