Imports System.Windows.Input

Partial Public Class FamilyWorkFlow
    Inherits Tormevo.Clinic.View.ViewBase

    ''' <summary>
    ''' Its empty body leaves AccessKeyPressed unhandled, so WPF's default access-key routing
    ''' proceeds unchanged.
    ''' </summary>
    Private Sub LocalAgencyStatictics_AccessKeyPressed(sender As Object, e As AccessKeyPressedEventArgs)

    End Sub
End Class
