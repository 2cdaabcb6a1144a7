''' <summary>
''' The constructor runs InitializeComponent, creating the controls declared in the matching XAML
''' file.
''' </summary>
Public Class VendorPortalUserPasswordResetPopupView

    Public Sub New()

        InitializeComponent()

    End Sub

End Class
