' Code-behind for a ViewBase view; besides loading its XAML, it looks up the imgHeader image in
' the icon list's item template when that list loads.
Imports System.Windows
Imports System.Windows.Controls
Imports Tormevo.Clinic.Model.Common.HelperClasses
Imports Tormevo.Clinic.ViewModel

Partial Public Class EditDashboard
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()

    End Sub

    Private Sub IconsList_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' DirectCast throws if this handler is wired to anything other than a TypeAheadComboBox.
        Dim lstIcons As TypeAheadComboBox = DirectCast(sender, TypeAheadComboBox)

        Dim myIconsTemplate As DataTemplate = lstIcons.ItemTemplate

        Dim myGroupImage As Image = DirectCast(myIconsTemplate.FindName("imgHeader", lstIcons), Image)

    End Sub

    Private Sub FindImageSource(ByVal sender As Object, ByVal e As RoutedEventArgs)

    End Sub

End Class
