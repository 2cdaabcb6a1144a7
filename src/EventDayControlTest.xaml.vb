Imports System.Windows

Partial Public Class EventDayControlTest

#Region " Constructor "

    Public Sub New()

        ' Any failure while loading the XAML propagates, so no half-built control is returned.
        Try
            ' This call is required by the designer.
            InitializeComponent()

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

End Class
