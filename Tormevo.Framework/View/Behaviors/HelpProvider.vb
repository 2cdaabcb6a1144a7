Imports System.Windows.Input
Imports Tormevo.ProxyService

Namespace Tormevo.Framework.View.Behaviors

    ''' <summary>
    ''' Names the help page of a part of a view: F1 pressed inside the part opens the page HelpKey
    ''' (HelpKey.htm) of the offline help server (WrapperHelper).
    ''' </summary>
    Public NotInheritable Class HelpProvider

        Public Shared ReadOnly HelpKeyProperty As DependencyProperty = DependencyProperty.RegisterAttached("HelpKey", GetType(String), GetType(HelpProvider), New PropertyMetadata(Nothing, AddressOf OnHelpKeyChanged))

        Public Shared Function GetHelpKey(target As DependencyObject) As String
            Return CStr(target.GetValue(HelpKeyProperty))
        End Function

        Public Shared Sub SetHelpKey(target As DependencyObject, value As String)
            target.SetValue(HelpKeyProperty, value)
        End Sub

        Private Shared Sub OnHelpKeyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim part As UIElement = TryCast(d, UIElement)
            If part Is Nothing Then Return
            RemoveHandler part.KeyDown, AddressOf OnKeyDown
            If e.NewValue IsNot Nothing Then AddHandler part.KeyDown, AddressOf OnKeyDown
        End Sub

        Private Shared Sub OnKeyDown(sender As Object, e As KeyEventArgs)
            If e.Key <> Key.F1 Then Return
            Dim page As Uri = HelpPage(GetHelpKey(DirectCast(sender, DependencyObject)))
            If page Is Nothing Then Return
            Process.Start(page.ToString())
            e.Handled = True
        End Sub

        ''' <summary>The address of the help page of the key on the offline help server; Nothing without a key.</summary>
        Private Shared Function HelpPage(helpKey As String) As Uri
            If String.IsNullOrEmpty(helpKey) Then Return Nothing
            Return WrapperHelper.GetOfflineHelpServerURI(helpKey & ".htm")
        End Function

    End Class

End Namespace
