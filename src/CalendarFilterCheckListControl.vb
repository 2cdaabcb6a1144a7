' A filter panel item built on CalendarFilterControl and its FilterCondition. It adds a
' FilteredList property for any sequence supplied by binding or code, and its Loaded handler runs
' no code.
Imports Tormevo.Clinic.ViewModel

Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports Tormevo.Core.Commands
Imports Tormevo.Clinic.ServiceProxy
Imports System.ServiceModel
Imports Tormevo.ProxyService

Public Class CalendarFilterCheckListControl : Inherits CalendarFilterControl
    ''' <summary>
    ''' Typed as non-generic IEnumerable, so any collection is accepted; the default is Nothing and
    ''' no change callback runs.
    ''' </summary>
    Public Shared ReadOnly FilteredListProperty As DependencyProperty = DependencyProperty.Register("FilteredList",
                                                                                                    GetType(IEnumerable),
                                                                                                    GetType(CalendarFilterCheckListControl),
                                                                                                    New PropertyMetadata(Nothing))

    Public Property FilteredList() As IEnumerable
        Get
            Return GetValue(FilteredListProperty)
        End Get
        Set(ByVal value As IEnumerable)
            SetValue(FilteredListProperty, value)
        End Set
    End Property

    Private Sub CalendarFilterCheckListControl_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub
End Class
