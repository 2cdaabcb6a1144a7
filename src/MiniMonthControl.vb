' A calendar-selection control that holds a collection of day summaries and a data template for
' drawing each day. The shared DaysSource callback forwards each replacement to an overridable
' per-instance hook, and a collection-change handler routes notifications to Refresh. The hook and
' Refresh have empty bodies here, so replacing or updating the days has no visible effect at this
' level.
Imports System.Windows.Controls
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports System.Windows
Imports System.Collections.Specialized



Public Class MiniMonthControl
    Inherits CalendarSelectionSafe

    Public Shared ReadOnly DaysSourceProperty As DependencyProperty = _
                    DependencyProperty.Register("DaysSource", GetType(ThreadSafeObservableCollection(Of ICalendarSummary)), GetType(MiniMonthControl), _
                   New FrameworkPropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnDaySourceChanged)))
    Public Property DaysSource() As ThreadSafeObservableCollection(Of ICalendarSummary)
        Get
            Return CType(GetValue(DaysSourceProperty), ThreadSafeObservableCollection(Of ICalendarSummary))
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of ICalendarSummary))
            SetValue(DaysSourceProperty, value)
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' Gives each instance its own collection rather than a shared default. Unlike SetValue,
        ' SetCurrentValue leaves no local value, so a style setter can still apply. It also raises
        ' OnDaySourceChanged with an old value of Nothing.
        SetCurrentValue(DaysSourceProperty, New ThreadSafeObservableCollection(Of ICalendarSummary))
    End Sub

    ''' <summary>
    ''' Shared initializers run in declaration order, so this field must stay above
    ''' DayTemplateProperty, or the metadata default becomes Nothing. The lookup runs once, when the
    ''' type is first initialized.
    ''' </summary>
    Private Shared m_DefaultDayTemplate As DataTemplate = Application.Current.Resources("DefaultMiniMonthCalendarDayButtonTemplate")
    Public Shared ReadOnly DayTemplateProperty As DependencyProperty = _
            DependencyProperty.Register("DayTemplate", GetType(DataTemplate), GetType(MiniMonthControl),
            New FrameworkPropertyMetadata(m_DefaultDayTemplate))

    Public Shared Sub OnDaySourceChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If d Is Nothing Then Exit Sub
        CType(d, MiniMonthControl).OnDaySourceChanged(e)
    End Sub

    Public Property DayTemplate As DataTemplate
        Get
            Return CType(GetValue(DayTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(DayTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Property DefaultDayTemplate As DataTemplate
        Get
            Return m_DefaultDayTemplate
        End Get
    End Property

    Protected Overridable Sub OnDaySourceChanged(ByVal e As DependencyPropertyChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Has the CollectionChanged signature, and any change in a collection it is subscribed to
    ''' leads to a full Refresh.
    ''' </summary>
    Protected Overridable Sub OnDaysSourceUpdated(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Refresh()
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
    End Sub


    Public Sub Refresh()

    End Sub
End Class
