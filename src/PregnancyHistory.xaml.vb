Imports System.Windows.Controls

Partial Public Class PregnancyHistoryView
    Inherits ViewBase


    ''' <summary>
    ''' All visible content comes from the PrenatalServicesControl that the XAML embeds.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
