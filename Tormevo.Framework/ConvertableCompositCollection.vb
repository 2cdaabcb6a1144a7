Namespace Tormevo.Framework

    ''' <summary>
    ''' Holds a collection in a dependency property, so a binding can hand it to another element
    ''' (and back) while a composite collection follows it.
    ''' </summary>
    Public Class ThreadSafeObservableCollectionContainer(Of T)
        Inherits DependencyObject

        Public Shared ReadOnly SourceCollectionProperty As DependencyProperty = DependencyProperty.Register("SourceCollection",
            GetType(ThreadSafeObservableCollection(Of T)), GetType(ThreadSafeObservableCollectionContainer(Of T)),
            New PropertyMetadata(Nothing, AddressOf OnSourceCollectionChanged))

        ''' <summary>Raised when the held collection is replaced.</summary>
        Public Event SourceCollectionChanged As EventHandler

        Public Sub New()
            SourceCollection = New ThreadSafeObservableCollection(Of T)
        End Sub

        Public Property SourceCollection As ThreadSafeObservableCollection(Of T)
            Get
                Return GetValue(SourceCollectionProperty)
            End Get
            Set(value As ThreadSafeObservableCollection(Of T))
                SetValue(SourceCollectionProperty, value)
            End Set
        End Property

        Private Shared Sub OnSourceCollectionChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, ThreadSafeObservableCollectionContainer(Of T)).OnSourceCollectionChanged()
        End Sub

        Private Sub OnSourceCollectionChanged()
            RaiseEvent SourceCollectionChanged(Me, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>
    ''' The items of every added container's collection together, following the containers when
    ''' their collections change or are replaced.
    ''' </summary>
    Public Class ConvertableCompositCollection(Of T)
        Inherits ObservableCollectonSummary(Of T)

        Private ReadOnly m_Containers As New List(Of ThreadSafeObservableCollectionContainer(Of T))

        Public Sub New()
            MyBase.New(Enumerable.Empty(Of ThreadSafeObservableCollection(Of T)))
        End Sub

        ''' <summary>Adds the container's collection to the items and follows the container from now on.</summary>
        Public Sub AddContainer(container As ThreadSafeObservableCollectionContainer(Of T))
            m_Containers.Add(container)
            AddHandler container.SourceCollectionChanged, AddressOf OnContainerChanged
            AddSource(container.SourceCollection)
        End Sub

        ''' <summary>Drops every container and its items, and follows none of them any more.</summary>
        Public Sub ClearContainers()
            For Each c In m_Containers
                RemoveHandler c.SourceCollectionChanged, AddressOf OnContainerChanged
            Next
            m_Containers.Clear()
            RemoveSources()
        End Sub

        Private Sub OnContainerChanged(sender As Object, e As EventArgs)
            RemoveSources()
            For Each c In m_Containers
                AddSource(c.SourceCollection)
            Next
        End Sub

    End Class

End Namespace
