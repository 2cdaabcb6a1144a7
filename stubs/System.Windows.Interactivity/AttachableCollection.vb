''' Stand-in for the System.Windows.Interactivity attach machinery: IAttachedObject, AttachedObject (the one attach and
''' detach that Behavior, TriggerBase and TriggerAction share) and the collection that attaches its items to the element
''' it belongs to (and detaches them when they leave it or the collection is detached).
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Windows

Namespace System.Windows.Interactivity

    ''' <summary>An object that can be attached to one DependencyObject at a time.</summary>
    Public Interface IAttachedObject
        Sub Attach(dependencyObject As DependencyObject)
        Sub Detach()
    End Interface

    ''' <summary>The rule every attachable object keeps: one element at a time, of the type it is made for.</summary>
    Friend Module AttachRules
        ''' <summary>False when target is already the element; throws when another element holds owner or target is of the wrong type.</summary>
        Friend Function CanAttach(current As DependencyObject, target As DependencyObject, owner As Object, associatedType As Type) As Boolean
            If target Is current Then Return False
            If current IsNot Nothing Then Throw New InvalidOperationException(String.Format("{0} is already attached to another object.", owner.GetType().Name))
            If target IsNot Nothing AndAlso Not associatedType.IsInstanceOfType(target) Then
                Throw New InvalidOperationException(String.Format("{0} cannot be attached to a {1}.", owner.GetType().Name, target.GetType().Name))
            End If
            Return True
        End Function
    End Module

    ''' <summary>Base of behaviors, triggers and actions: holds the element it is attached to and runs OnAttached
    ''' after attaching and OnDetaching before detaching.</summary>
    Public MustInherit Class AttachedObject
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
        ''' <summary>The element the object is attached to; Nothing while detached.</summary>
        Protected ReadOnly Property AssociatedObject As DependencyObject
            Get
                Return m_AssociatedObject
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>Called after the object is attached to AssociatedObject.</summary>
        Protected Overridable Sub OnAttached()
        End Sub

        ''' <summary>Called while AssociatedObject is still set, just before the object is detached.</summary>
        Protected Overridable Sub OnDetaching()
        End Sub

        Public Sub Attach(dependencyObject As DependencyObject) Implements IAttachedObject.Attach
            If Not CanAttach(m_AssociatedObject, dependencyObject, Me, m_AssociatedType) Then Return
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
            Return DirectCast(Activator.CreateInstance(Me.GetType(), True), Freezable)
        End Function

        ''' <summary>An attached object holds event handlers, so it never freezes.</summary>
        Protected Overrides Function FreezeCore(isChecking As Boolean) As Boolean
            Return False
        End Function
#End Region

    End Class

    ''' <summary>A collection of attachable items: each item is attached to the collection's element while both hold.</summary>
    Public MustInherit Class AttachableCollection(Of T As {DependencyObject, IAttachedObject})
        Inherits FreezableCollection(Of T)
        Implements IAttachedObject

#Region "Fields"
        Private m_AssociatedObject As DependencyObject
        ''' <summary>The items attached now, to find what Add, Remove or Clear changed.</summary>
        Private ReadOnly m_Attached As New List(Of T)
#End Region

#Region "Constructor"
        Friend Sub New()
            AddHandler DirectCast(Me, INotifyCollectionChanged).CollectionChanged, AddressOf OnItemsChanged
        End Sub
#End Region

#Region "Methods"
        ''' <summary>Attaches the collection and every item in it to dependencyObject.</summary>
        Public Sub Attach(dependencyObject As DependencyObject) Implements IAttachedObject.Attach
            If Not CanAttach(m_AssociatedObject, dependencyObject, Me, GetType(DependencyObject)) Then Return
            m_AssociatedObject = dependencyObject
            SyncItems()
        End Sub

        ''' <summary>Detaches every item and the collection.</summary>
        Public Sub Detach() Implements IAttachedObject.Detach
            For Each item As T In m_Attached
                item.Detach()
            Next
            m_Attached.Clear()
            m_AssociatedObject = Nothing
        End Sub

        Private Sub OnItemsChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If m_AssociatedObject IsNot Nothing Then SyncItems()
        End Sub

        ''' <summary>Detaches items that left the collection and attaches items that joined it.</summary>
        Private Sub SyncItems()
            For Each item As T In m_Attached.ToArray()
                If Not Contains(item) Then
                    item.Detach()
                    m_Attached.Remove(item)
                End If
            Next
            For Each item As T In Me
                If Not m_Attached.Contains(item) Then
                    item.Attach(m_AssociatedObject)
                    m_Attached.Add(item)
                End If
            Next
        End Sub

        Protected Overrides Function CreateInstanceCore() As Freezable
            Return DirectCast(Activator.CreateInstance(Me.GetType(), True), Freezable)
        End Function

        ''' <summary>Attached items hold event handlers, so the collection never freezes.</summary>
        Protected Overrides Function FreezeCore(isChecking As Boolean) As Boolean
            Return False
        End Function
#End Region

    End Class

End Namespace
