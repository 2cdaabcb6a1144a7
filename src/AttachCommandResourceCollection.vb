Imports System.Windows

''' <summary>
''' This class is required as a workaround in 3.5SP1 where freezable elements
''' with binding expressions are freezable but freeze fails for them.
''' 
''' Allows the collection to be forzen
''' </summary>
''' <remarks>Added for NetClinic 1.0</remarks>
Public Class AttachCommandResourceCollection

    ''' <summary>
    ''' Same attached name as BindingBridge's property, which does not clash because attached
    ''' names only need to be unique per owner type.
    ''' </summary>
    Friend Shared ReadOnly CommandsProperty As DependencyProperty = DependencyProperty.RegisterAttached("InternalMappings", GetType(CommandResourceCollection), GetType(AttachCommandResourceCollection), New UIPropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnMappingsChanged)))
    ''' <summary>
    ''' Never returns Nothing. On first read an empty collection is created and stored as a
    ''' local value on obj.
    ''' </summary>
    Friend Shared Function InternalGetMappingCollection(ByVal obj As DependencyObject) As CommandResourceCollection
        Dim collection As CommandResourceCollection = TryCast(obj.GetValue(CommandsProperty), CommandResourceCollection)
        If collection Is Nothing Then
            collection = New CommandResourceCollection()
            SetMappings(obj, collection)
        End If
        Return collection
    End Function

    Public Shared Function GetMappings(ByVal obj As DependencyObject) As CommandResourceCollection
        Return InternalGetMappingCollection(obj)
    End Function

    Public Shared Sub SetMappings(ByVal obj As DependencyObject, ByVal value As CommandResourceCollection)
        obj.SetValue(CommandsProperty, value)
    End Sub

    Private Shared Sub OnMappingsChanged(ByVal target As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
    End Sub
End Class
