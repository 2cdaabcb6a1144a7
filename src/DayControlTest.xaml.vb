Public Class DayControlTest

    ''' <summary>
    ''' Any exception from loading the XAML propagates to the caller.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Try
            InitializeComponent()
        Catch ex As Exception
            Throw ex
        End Try
        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
