' Declares an attached Boolean flag, IsFixed, with a default of False and plain get and set
' accessors. No change callback is registered, so setting it only stores the value.
Imports System.Windows

Public Class ExpanderBehaviors

    Public Shared ReadOnly IsFixedProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsFixed", GetType(Boolean), GetType(ExpanderBehaviors), New UIPropertyMetadata(False))

    Public Shared Function GetIsFixed(ByVal element As DependencyObject) As Boolean

        Return CBool(element.GetValue(IsFixedProperty))

    End Function

    Public Shared Sub SetIsFixed(ByVal element As DependencyObject, ByVal value As Boolean)
        element.SetValue(IsFixedProperty, value)

    End Sub

End Class
