' Code-behind for a sample page that switches the application's color scheme when one of three
' radio buttons is checked. The handlers have no Handles clause, so they are wired from the page's
' XAML. Each one passes a different resource dictionary path to TemplateHelper.ApplyTemplate.
Imports System.Windows
Imports System.Windows.Controls

Public Class StyleSamplePage
    Inherits ViewBase

#Region " Constructors "

    Sub New()

        Try
            ' Required for design-time support.
            Me.InitializeComponent()

        Catch myExc As Exception
            Throw myExc
        End Try
    End Sub

#End Region

#Region " Member Methods "

    Private Sub CustomTheme1RadioButton_Checked(sender As Object, e As RoutedEventArgs)
        ' The path is a relative pack URI. The part before ";component" names the assembly that
        ' holds the XAML dictionary.
        TemplateHelper.ApplyTemplate("/Tormevo.Clinic.View;component/Resources/Styles/ThemeColorSets/DefaultColorScheme.xaml")
    End Sub

    Private Sub CustomTheme2RadioButton_Checked(sender As Object, e As RoutedEventArgs)
        TemplateHelper.ApplyTemplate("/Tormevo.Clinic.View;component/Resources/Styles/ThemeColorSets/CustomColorScheme.xaml")
    End Sub

    Private Sub Compliant508ThemeRadioButton_Checked(sender As Object, e As RoutedEventArgs)
        TemplateHelper.ApplyTemplate("/Tormevo.Clinic.View;component/Resources/Styles/ThemeColorSets/508CompliantScheme.xaml")
    End Sub

    Private Sub WaitButton_Click(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

    End Sub

#End Region

End Class
