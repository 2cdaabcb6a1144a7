''' Stand-in for the System.Windows.Interactivity behaviors: Behavior, Behavior(Of T) and BehaviorCollection.
''' A behavior runs OnAttached when it joins an element's Interaction.GetBehaviors collection and OnDetaching when it leaves.
Imports System.Windows

Namespace System.Windows.Interactivity

    ''' <summary>Base of all behaviors: holds the element it is attached to.</summary>
    Public MustInherit Class Behavior
        Inherits Freezable
        Implements IAttachedObject

#Region "Fields"
        Private m_AssociatedObject As DependencyObject
        Private ReadOnly m_AssociatedType As Type
#End Region

#Region "Constructor"
        Friend Sub New(associatedType As Type)
            m_AssociatedType = associatedType
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The type of element this behavior can be attached to.</summary>
        Protected ReadOnly Property AssociatedType As Type
            Get
                Return m_AssociatedType
            End Get
        End Property

        Protected ReadOnly Property AssociatedObject As DependencyObject
            Get
                Return m_AssociatedObject
            End Get
        End Property

        Private ReadOnly Property IAttachedObject_AssociatedObject As DependencyObject Implements IAttachedObject.AssociatedObject
            Get
                Return m_AssociatedObject
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>Called after the behavior is attached to AssociatedObject.</summary>
        Protected Overridable Sub OnAttached()
        End Sub

        ''' <summary>Called while AssociatedObject is still set, just before the behavior is detached.</summary>
        Protected Overridable Sub OnDetaching()
        End Sub

        Public Sub Attach(dependencyObject As DependencyObject) Implements IAttachedObject.Attach
            If dependencyObject Is m_AssociatedObject Then Return
            If m_AssociatedObject IsNot Nothing Then Throw New InvalidOperationException("The behavior is already attached to another object.")
            If dependencyObject IsNot Nothing AndAlso Not m_AssociatedType.IsInstanceOfType(dependencyObject) Then
                Throw New InvalidOperationException(String.Format("{0} cannot be attached to a {1}.", Me.GetType().Name, dependencyObject.GetType().Name))
            End If
            WritePreamble()
            m_AssociatedObject = dependencyObject
            WritePostscript()
            If dependencyObject IsNot Nothing Then OnAttached()
        End Sub

        Public Sub Detach() Implements IAttachedObject.Detach
            If m_AssociatedObject Is Nothing Then Return
            OnDetaching()
            WritePreamble()
            m_AssociatedObject = Nothing
            WritePostscript()
        End Sub

        Protected Overrides Function CreateInstanceCore() As Freezable
            Return DirectCast(Activator.CreateInstance(Me.GetType()), Freezable)
        End Function

        ''' <summary>An attached behavior holds event handlers, so it never freezes.</summary>
        Protected Overrides Function FreezeCore(isChecking As Boolean) As Boolean
            Return False
        End Function
#End Region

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
