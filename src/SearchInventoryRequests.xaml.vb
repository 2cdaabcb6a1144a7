Imports System.Windows

''' <summary>
''' Public class with one private method shaped as a routed-event handler, taking the sender and
''' RoutedEventArgs.
''' </summary>
Public Class SearchInventoryRequests

  Private Sub DataInputForm_Expanded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

  End Sub

End Class
