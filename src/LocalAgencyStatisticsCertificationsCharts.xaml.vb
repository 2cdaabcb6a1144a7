Imports System.Windows.Controls

''' <summary>
''' Base must stay UserControl to match the markup's root element.
''' </summary>
Public Class LocalAgencyStatisticsCertificationsCharts
    Inherits UserControl
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
