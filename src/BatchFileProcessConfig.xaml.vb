' Copies each change of a PasswordBox's text into the Password property of the view model set as
' this view's DataContext.
Imports Tormevo.Clinic.ViewModel

Partial Public Class BatchFileProcessConfig

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub PasswordChangedHandler(ByVal sender As Object, ByVal args As RoutedEventArgs)
        Dim vm As Tormevo.Clinic.ViewModel.BatchFileProcessConfig = CType(DataContext, Tormevo.Clinic.ViewModel.BatchFileProcessConfig)
        ' Skips the copy while no DataContext is set.
        If (vm IsNot Nothing) Then
            vm.Password = CType(args.Source, PasswordBox).Password
        End If
    End Sub
End Class
