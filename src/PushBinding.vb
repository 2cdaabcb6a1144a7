' Keeps a per-element collection of PushBinding items, reached through an attached property that
' is created lazily on first read. Each item added is handed the owning FrameworkElement through
' SetupTargetBinding, so items never need to locate their target themselves. Only Add
' notifications are acted on; removing, replacing or resetting items calls nothing here.
Option Explicit On
Option Strict On
Option Infer On

Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Logging

Public Class PushBindingCollection
    Inherits System.Windows.FreezableCollection(Of PushBinding)
    Private m_TargetObject As FrameworkElement

    Public Sub New(target As FrameworkElement)

        Me.TargetObject = target
        ' The cast reaches the collection's change event through the INotifyCollectionChanged
        ' interface, so every later Add triggers the wiring below.
        AddHandler DirectCast(Me, System.Collections.Specialized.INotifyCollectionChanged).CollectionChanged, AddressOf Me.CollectionChanged
    End Sub

    Private Sub CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        If e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Add Then
            For Each pb As PushBinding In e.NewItems
                pb.SetupTargetBinding(Me.TargetObject)
            Next
        End If
    End Sub

    Public Property TargetObject() As FrameworkElement
        Get
            Return m_TargetObject
        End Get
        Private Set(value As FrameworkElement)
            m_TargetObject = value
        End Set
    End Property

End Class

Public Class PushBindingManager
    ''' <summary>
    ''' The registered name differs from the GetPushBindings and SetPushBindings accessors, so XAML
    ''' that uses PushBindings goes through the getter and gets an auto-created collection.
    ''' </summary>
    Public Shared PushBindingsProperty As DependencyProperty = DependencyProperty.RegisterAttached("PushBindingsInternal", GetType(PushBindingCollection), GetType(PushBindingManager), New UIPropertyMetadata(Nothing))

    Public Shared Function GetPushBindings(obj As FrameworkElement) As PushBindingCollection
        ' The default metadata is Nothing, so each element gets its own collection the first time
        ' it is read, bound to that element.
        If obj.GetValue(PushBindingsProperty) Is Nothing Then
            obj.SetValue(PushBindingsProperty, New PushBindingCollection(obj))
        End If
        Return DirectCast(obj.GetValue(PushBindingsProperty), PushBindingCollection)
    End Function

    Public Shared Sub SetPushBindings(obj As FrameworkElement, value As PushBindingCollection)
        obj.SetValue(PushBindingsProperty, value)
    End Sub
End Class
