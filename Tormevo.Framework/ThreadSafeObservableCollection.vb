Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Threading

Namespace Tormevo.Framework

    ''' <summary>
    ''' An observable collection that may be changed from any thread: each change runs on the
    ''' dispatcher of the thread that made the collection, so bound views hear it on their own thread.
    ''' </summary>
    Public Class ThreadSafeObservableCollection(Of T)
        Inherits ObservableCollection(Of T)

        Private ReadOnly m_Dispatcher As Dispatcher = Dispatcher.CurrentDispatcher

        Public Sub New()
        End Sub

        Public Sub New(items As List(Of T))
            MyBase.New(items)
        End Sub

#Region "Methods"
        ''' <summary>Adds the item unless an equal item is already held.</summary>
        Public Sub AddUniqueItem(item As T)
            If Not Contains(item) Then Add(item)
        End Sub

        ''' <summary>Replaces the whole content with the items, telling the views once.</summary>
        Public Sub ResetItems(newItems As IEnumerable(Of T))
            OnDispatcher(Sub()
                             Items.Clear()
                             For Each it In newItems
                                 Items.Add(it)
                             Next
                             OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Count"))
                             OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Item[]"))
                             OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
                         End Sub)
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            OnDispatcher(Sub() MyBase.InsertItem(index, item))
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            OnDispatcher(Sub() MyBase.RemoveItem(index))
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            OnDispatcher(Sub() MyBase.SetItem(index, item))
        End Sub

        Protected Overrides Sub MoveItem(oldIndex As Integer, newIndex As Integer)
            OnDispatcher(Sub() MyBase.MoveItem(oldIndex, newIndex))
        End Sub

        Protected Overrides Sub ClearItems()
            OnDispatcher(Sub() MyBase.ClearItems())
        End Sub

        ''' <summary>
        ''' Runs the change on the collection's dispatcher. All changes run on that one thread, so
        ''' they never overlap; no lock is held while another thread waits for it.
        ''' </summary>
        Private Sub OnDispatcher(change As Action)
            If m_Dispatcher.CheckAccess() Then change() Else m_Dispatcher.Invoke(DispatcherPriority.Normal, change)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' One read-only view over several collections: holds the items of all of them, in order,
    ''' and follows their changes.
    ''' </summary>
    Public Class ObservableCollectonSummary(Of T)
        Inherits ThreadSafeObservableCollection(Of T)

        Private ReadOnly m_Sources As New List(Of ThreadSafeObservableCollection(Of T))

        Public Sub New(sources As IEnumerable(Of ThreadSafeObservableCollection(Of T)))
            For Each source In sources
                AddSource(source)
            Next
        End Sub

        ''' <summary>Adds the collection's items (once per collection) and follows its changes.</summary>
        Protected Sub AddSource(source As ThreadSafeObservableCollection(Of T))
            If source Is Nothing OrElse m_Sources.Contains(source) Then Return
            m_Sources.Add(source)
            AddHandler source.CollectionChanged, AddressOf OnSourceChanged
            Rebuild()
        End Sub

        ''' <summary>Drops every collection and its items, and stops following them.</summary>
        Protected Sub RemoveSources()
            For Each source In m_Sources
                RemoveHandler source.CollectionChanged, AddressOf OnSourceChanged
            Next
            m_Sources.Clear()
            Rebuild()
        End Sub

        Private Sub OnSourceChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            Rebuild()
        End Sub

        Private Sub Rebuild()
            ResetItems(m_Sources.SelectMany(Function(s) s).ToList())
        End Sub

    End Class

End Namespace
