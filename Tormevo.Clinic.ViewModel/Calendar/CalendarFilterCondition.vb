Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A filter of a calendar side panel: the values that can be chosen and those chosen;
    ''' Matches tells whether an item passes (all pass while nothing is chosen).
    ''' </summary>
    Public Class CalendarFilterCondition(Of T)
        Public Property Name As String
        Public Property Values As IList(Of T) = New List(Of T)
        Public Property SelectedValues As IList(Of T) = New List(Of T)

        Public Function Matches(value As T) As Boolean
            Return SelectedValues.Count = 0 OrElse SelectedValues.Contains(value)
        End Function
    End Class

End Namespace
