''' Stand-in for the System.Windows.Interactivity behaviors: Behavior, Behavior(Of T) and BehaviorCollection.
''' A behavior runs OnAttached when it joins an element's Interaction.GetBehaviors collection and OnDetaching when it leaves.
Imports System.Windows

Namespace System.Windows.Interactivity

    ''' <summary>Base of all behaviors (attach and detach are AttachedObject's).</summary>
    Public MustInherit Class Behavior
        Inherits AttachedObject

        Friend Sub New(associatedType As Type)
            MyBase.New(associatedType)
        End Sub
    End Class

    ''' <summary>A behavior for elements of type T.</summary>
    Public MustInherit Class Behavior(Of T As DependencyObject)
        Inherits Behavior

        Protected Sub New()
            MyBase.New(GetType(T))
        End Sub

        Protected Shadows ReadOnly Property AssociatedObject As T
            Get
                Return DirectCast(MyBase.AssociatedObject, T)
            End Get
        End Property
    End Class

    ''' <summary>The behaviors of one element (Interaction.GetBehaviors).</summary>
    Public NotInheritable Class BehaviorCollection
        Inherits AttachableCollection(Of Behavior)

        Friend Sub New()
        End Sub
    End Class

End Namespace
