Imports Tormevo.Framework

Namespace Tormevo.Clinic

    ''' <summary>
    ''' The views that the view factory keeps to hand out again.
    ''' </summary>
    Public NotInheritable Class Cache

        Friend Shared ReadOnly Views As New Dictionary(Of Type, UserControl)

        ''' <summary>Forgets every kept view, so the next navigation builds new ones.</summary>
        Public Shared Sub ClearViewCache()
            Views.Clear()
        End Sub

    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Builds the views the Shell shows, handing out a kept one where the view allows it.
    ''' </summary>
    Public NotInheritable Class ViewFactory

        Public Shared Function GetView(viewType As Type) As UserControl
            Dim view As UserControl = Nothing
            If Cache.Views.TryGetValue(viewType, view) Then Return view
            view = DirectCast(Activator.CreateInstance(viewType), UserControl)
            Dim cachable = TryCast(view, IView)
            If cachable IsNot Nothing AndAlso cachable.IsCachable Then Cache.Views(viewType) = view
            Return view
        End Function

    End Class

End Namespace
