''' <summary>
''' The command resources attached to an element through AttachCommandResourceCollection.Mappings.
''' As a FreezableCollection it passes the element's inheritance context (its DataContext) to
''' the Freezable items, so bindings declared on them resolve.
''' </summary>
Public Class CommandResourceCollection
    Inherits FreezableCollection(Of Freezable)
End Class
