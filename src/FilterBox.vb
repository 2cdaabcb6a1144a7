' A ListBox whose two overrides only pass item changes and ItemsSource replacements on to the base
' ListBox, so it behaves as a plain ListBox.
Imports System.Windows.Controls
Imports System.Collections.Specialized

Public Class FilterBox
    Inherits ListBox

    Protected Overrides Sub OnItemsChanged(ByVal e As NotifyCollectionChangedEventArgs)
        MyBase.OnItemsChanged(e)
    End Sub

    Protected Overrides Sub OnItemsSourceChanged(ByVal oldValue As System.Collections.IEnumerable, ByVal newValue As System.Collections.IEnumerable)
        MyBase.OnItemsSourceChanged(oldValue, newValue)
    End Sub
End Class
