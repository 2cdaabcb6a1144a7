' Code-behind for a summary control that can be dragged with the mouse and, on Ctrl+Alt+E, passes
' its data context to the view model to minimize the summary.
Imports System.Windows.Controls
Imports Tormevo.Clinic.ViewModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports Microsoft.Expression.Interactivity.Layout

Partial Public Class ValidationErrorSummary
    Inherits UserControl


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim items As BehaviorCollection = System.Windows.Interactivity.Interaction.GetBehaviors(Me)
        items.Add(New MouseDragElementBehavior())
    End Sub

    Private Sub ValidationErrorSummary_OnPreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Masking drops Shift and Windows keys, so both Ctrl and Alt must be held but extra
        ' modifiers still match.
        If e.Key = Key.E AndAlso (Keyboard.Modifiers And (ModifierKeys.Alt Or ModifierKeys.Control)) = (ModifierKeys.Alt Or ModifierKeys.Control) Then
            Dim vm = DirectCast(Me.DataContext, Tormevo.Clinic.ViewModel.ViewModelBase)
            vm.OnMinimizeValidationErrorSummary(Me.DataContext)
        End If
    End Sub


End Class
