Namespace Tormevo.Framework.View.Common

    ''' <summary>
    ''' Gives an element a context menu from a resource (which may be set later, as a dynamic
    ''' resource): the menu set here becomes the element's ContextMenu.
    ''' </summary>
    Public NotInheritable Class ContextMenuService

        Public Shared ReadOnly ContextMenuProperty As DependencyProperty = DependencyProperty.RegisterAttached("ContextMenu", GetType(ContextMenu), GetType(ContextMenuService), New PropertyMetadata(Nothing, Sub(d, e) If TypeOf d Is FrameworkElement Then DirectCast(d, FrameworkElement).ContextMenu = CType(e.NewValue, ContextMenu)))

        Public Shared Function GetContextMenu(target As DependencyObject) As ContextMenu
            Return CType(target.GetValue(ContextMenuProperty), ContextMenu)
        End Function

        Public Shared Sub SetContextMenu(target As DependencyObject, value As ContextMenu)
            target.SetValue(ContextMenuProperty, value)
        End Sub

    End Class

End Namespace
