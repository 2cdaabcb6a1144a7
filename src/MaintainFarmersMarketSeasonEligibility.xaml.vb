Partial Public Class FarmersMarketEligibilityView
    Inherits ViewBase

    Private Sub ComboBox_Selected(sender As Object, e As System.Windows.RoutedEventArgs)

    End Sub

#Region " Constructor "

    ''' <summary>
    ''' Initialize the Maintain Farmers Market Season Eligibility view.
    ''' </summary>
    Public Sub New()

        'Let me use InitializeComponent method.
        InitializeComponent()

    End Sub

#End Region

End Class
