' Lets bound Boolean values close the Window that contains an element or set its DialogResult.
' DialogClose closes the window when it goes from False to True. IsDialogResultValid copies its
' new value into DialogResult once the window has loaded. Both callbacks find the window through
' GetParentDialog, which walks up the logical Parent chain.
Imports System.Windows

Public Class DialogBehavior

    Public Shared ReadOnly DialogCloseProperty _
        As DependencyProperty =
            DependencyProperty.RegisterAttached("DialogClose",
                                                GetType(Boolean),
                                                GetType(DialogBehavior),
                                                New UIPropertyMetadata(False, AddressOf OnDialogCloseChanged))

    Public Shared ReadOnly IsDialogResultValidProperty _
           As DependencyProperty =
                DependencyProperty.RegisterAttached("IsDialogResultValid",
                                                GetType(Boolean),
                                                GetType(DialogBehavior),
                                                New UIPropertyMetadata(False, AddressOf OnIsDialogResultValidChanged))
    Public Shared Function GetDialogClose(ByVal source As DependencyObject) As Boolean
        Return CType(source.GetValue(DialogCloseProperty), Boolean)
    End Function

    Public Shared Sub SetDialogClose(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(DialogCloseProperty, value)
    End Sub

    Public Shared Function GetIsDialogResultValid(ByVal source As DependencyObject) As Boolean
        Return CType(source.GetValue(IsDialogResultValidProperty), Boolean)
    End Function

    Public Shared Sub SetIsDialogResultValid(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(IsDialogResultValidProperty, value)
    End Sub


    Private Shared Sub OnDialogCloseChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' Acts only on the change from False to True. To close again later, the value must be set
        ' back to False first, because setting an unchanged value raises no callback.
        If Not CType(e.OldValue, Boolean) AndAlso CType(e.NewValue, Boolean) Then
            Dim target As Window = GetParentDialog(sender)
            If target IsNot Nothing Then
                target.Close()
            End If
        End If
    End Sub

    'Do dialog close when no validation is desired on a dialog window
    Private Shared Sub OnIsDialogResultValidChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim target As Window = GetParentDialog(sender)
        ' The IsLoaded check ignores values that arrive before the window has loaded. In WPF,
        ' setting DialogResult on a window shown with ShowDialog also closes it.
        If target IsNot Nothing AndAlso target.IsLoaded Then
            target.DialogResult = CType(e.NewValue, Boolean)
        End If
    End Sub

    Public Shared Function GetParentDialog(ByVal sender As Object) As Window
        If sender Is Nothing Then
            Return Nothing
        Else
            ' Starts at the sender's parent, so a Window passed in directly is not returned
            ' itself. CType throws if the sender or any parent on the way is not a
            ' FrameworkElement. An element with no logical parent, such as one that has not been
            ' placed yet, gives Nothing.
            Dim parent As Object = CType(sender, FrameworkElement).Parent

            While (parent IsNot Nothing) AndAlso Not TypeOf parent Is Window
                parent = CType(parent, FrameworkElement).Parent
            End While

            If TypeOf parent Is Window Then
                Return CType(parent, Window)
            Else
                Return Nothing
            End If
        End If
    End Function
End Class
