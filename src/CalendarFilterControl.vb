' Abstract base for calendar filter panel items, derived from MultiExpandPanelItem, that holds the
' filter's condition in the FilterCondition dependency property.
Imports Tormevo.Clinic.ViewModel

Imports System.Windows
Imports System.Windows.Controls.Primitives

Public MustInherit Class CalendarFilterControl : Inherits MultiExpandPanelItem
    ''' <summary>
    ''' Registered for CalendarFilterCondition(Of Object) exactly. Generic classes are invariant, so
    ''' SetValue rejects a condition with another type argument. The default is Nothing.
    ''' </summary>
    Public Shared ReadOnly FilterConditionProperty As DependencyProperty = DependencyProperty.Register("FilterCondition",
                                                                                                        GetType(CalendarFilterCondition(Of Object)),
                                                                                                        GetType(CalendarFilterControl),
                                                                                                        New UIPropertyMetadata(Nothing))

    Public Property FilterCondition() As CalendarFilterCondition(Of Object)
        Get
            Return GetValue(FilterConditionProperty)
        End Get
        Set(ByVal value As CalendarFilterCondition(Of Object))
            SetValue(FilterConditionProperty, value)
        End Set
    End Property
End Class
