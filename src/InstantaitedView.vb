' Declares three view classes with no members, and SearchProductInventory, whose Expanded-style
' routed event handler has an empty body.
Imports System.Windows.Controls
Imports Microsoft.Practices.Prism.Regions

Public Class AddOrEditInventoryTypePopup
End Class

Partial Public Class SearchProductInventory

    Private Sub DataInputForm_Expanded(sender As Object, e As Windows.RoutedEventArgs)

    End Sub

End Class

Public Class SelectLocationPopup

End Class
