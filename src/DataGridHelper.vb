''' <summary>
''' Data grid helpers: the marker of columns that were read-only before a grid was locked, and the
''' visual child search.
''' </summary>
Public Class DataGridHelper

    Public Shared ReadOnly DataGridColumnReadOnlyProperty As DependencyProperty = DependencyProperty.RegisterAttached("DataGridColumnReadOnly", GetType(Boolean), GetType(DataGridHelper), New PropertyMetadata(False))

    Public Shared Function GetDataGridColumnReadOnly(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(DataGridColumnReadOnlyProperty))
    End Function

    Public Shared Sub SetDataGridColumnReadOnly(element As DependencyObject, value As Boolean)
        element.SetValue(DataGridColumnReadOnlyProperty, value)
    End Sub

    ''' <summary>The first visual descendant of type T.</summary>
    Public Shared Function GetVisualChild(Of T As Visual)(parent As Visual) As T
        Return UIExtentionMethods.GetVisualChild(Of T)(parent)
    End Function

End Class
