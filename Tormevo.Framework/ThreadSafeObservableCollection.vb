Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Threading

Namespace Tormevo.Framework

    ''' <summary>
    ''' An observable collection whose change notices reach listeners on the thread that created
    ''' it, so a list filled from a worker thread can still be bound to the view.
    ''' </summary>
    Public Class ThreadSafeObservableCollection(Of T)
        Inherits ObservableCollection(Of T)

        Private ReadOnly m_Dispatcher As Dispatcher = Dispatcher.CurrentDispatcher

        Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
            If m_Dispatcher.CheckAccess() Then
                MyBase.OnCollectionChanged(e)
            Else
                m_Dispatcher.Invoke(Sub() MyBase.OnCollectionChanged(e))
            End If
        End Sub

    End Class

End Namespace
