' Lets markup attach a collection of bridge items to an element and ties each item to that element
' as its Source. GetMappings creates and stores an empty collection on first read. Storing it runs
' OnMappingsChanged, which stamps the element onto the items already present. It also subscribes
' to the collection's change notifications, so items added afterwards, as markup does after
' reading the collection, get the same Source.
Imports System.Windows
Imports System.Collections.Specialized

Public Class BindingBridge
    Friend Shared ReadOnly MappingsProperty As DependencyProperty = DependencyProperty.RegisterAttached("InternalMappings", GetType(BindingBridgeCollection), GetType(BindingBridge), New UIPropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnMappingsChanged)))
    Friend Shared Function InternalGetMappingCollection(ByVal obj As DependencyObject) As BindingBridgeCollection
        ' TryCast gives Nothing both when no value is stored and when the stored value is another
        ' type; either way a new collection replaces it.
        Dim collection As BindingBridgeCollection = TryCast(obj.GetValue(MappingsProperty), BindingBridgeCollection)
        If collection Is Nothing Then
            collection = New BindingBridgeCollection()
            SetMappings(obj, collection)
        End If

        Return collection
    End Function

    Public Shared Function GetMappings(ByVal obj As DependencyObject) As BindingBridgeCollection
        Return InternalGetMappingCollection(obj)
    End Function


    Public Shared Sub SetMappings(ByVal obj As DependencyObject, ByVal value As BindingBridgeCollection)
        obj.SetValue(MappingsProperty, value)
    End Sub

    Private Shared Sub OnMappingsChanged(ByVal target As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' Clearing the property or setting it to Nothing lands here with no collection, so nothing
        ' is stamped or subscribed.
        Dim items As BindingBridgeCollection = TryCast(e.NewValue, BindingBridgeCollection)
        If items Is Nothing Then
            Return
        End If

        Dim fe As FrameworkElement = TryCast(target, FrameworkElement)
        If fe Is Nothing Then
            Return
        End If

        For Each item As BindingBridgeItem In items
            item.Source = fe
        Next

        Dim notify As INotifyCollectionChanged = TryCast(items, INotifyCollectionChanged)
        If notify IsNot Nothing Then
            ' A new handler is added on each change that supplies a collection. Only added items
            ' are handled, so removed items keep the element as their Source.
            AddHandler notify.CollectionChanged, Sub(sender As Object, args As NotifyCollectionChangedEventArgs)
                                                     If args.NewItems Is Nothing Then
                                                         Return
                                                     End If
                                                     For Each added As BindingBridgeItem In args.NewItems
                                                         added.Source = fe
                                                     Next
                                                 End Sub
        End If
    End Sub
End Class
