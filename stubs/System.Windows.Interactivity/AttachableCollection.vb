''' Stand-in for the System.Windows.Interactivity attach machinery: IAttachedObject and the collection that attaches
''' its items to the element it belongs to (and detaches them when they leave it or the collection is detached).
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Windows

Namespace System.Windows.Interactivity

    ''' <summary>An object that can be attached to one DependencyObject at a time.</summary>
    Public Interface IAttachedObject
        ReadOnly Property AssociatedObject As DependencyObject
        Sub Attach(dependencyObject As DependencyObject)
        Sub Detach()
    End Interface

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

#Region "Properties"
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
        ''' <summary>Attaches the collection and every item in it to dependencyObject.</summary>
        Public Sub Attach(dependencyObject As DependencyObject) Implements IAttachedObject.Attach
            If dependencyObject Is m_AssociatedObject Then Return
            If m_AssociatedObject IsNot Nothing Then Throw New InvalidOperationException("The collection is already attached to another object.")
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
