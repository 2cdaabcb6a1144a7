' A ListBox whose item-change and ItemsSource-change overrides only call the base ListBox
' handlers, so it behaves like a plain ListBox.
Imports System.Windows.Controls

Public Class NodeNavigator
  Inherits ListBox


  Protected Overrides Sub OnItemsChanged(e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    MyBase.OnItemsChanged(e)
  End Sub

  Protected Overrides Sub OnItemsSourceChanged(oldValue As System.Collections.IEnumerable, newValue As System.Collections.IEnumerable)
    MyBase.OnItemsSourceChanged(oldValue, newValue)
  End Sub

End Class
