Imports System.ComponentModel

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Base of the objects that views bind to.
    ''' </summary>
    Public MustInherit Class NotifyPropertyChangedBase
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Without a name, tells the bindings that every property changed.
        ''' </summary>
        Public Sub RaisePropertyChanged(Optional propertyName As String = "")
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>Tells the bindings that each of the named properties changed.</summary>
        Public Sub RaisePropertyChanged(ParamArray propertyNames() As String)
            For Each name In propertyNames
                RaisePropertyChanged(name)
            Next
        End Sub

    End Class

End Namespace
