' WPF binding converters for a calendar view. Each class turns one or more bound values, plus an
' optional ConverterParameter, into what a template needs: the day record for a date, a filtered
' slot list, a visibility flag or a merged event collection. The converters are independent of one
' another. Only FilterTimeSlots carries state of its own, its EventSubType dependency property set
' on the converter instance. Most guard clauses return a placeholder object, an empty list or a
' fixed Boolean instead of Nothing, so templates receive a usable value, and every ConvertBack
' throws, so these bindings run one way only.
Imports System.Windows
Imports System.Windows.Data
Imports Tormevo.Framework

Namespace MasterCalendarValueConverters
''' <summary>
''' Returns the calendar day of a node that falls on the given date
''' </summary>
Public Class ConvertNodeToCalendarDay
    Implements System.Windows.Data.IMultiValueConverter

#Region " IMultiValueConverter implementation "


    ''' <summary>
    ''' Expects values(0) to be a Node and values(1) a Date. Returns the entry of the node's
    ''' NodeDayCollection whose Date.DayAtMidnight equals that Date, or a new CalendarDay so the
    ''' bound template never gets Nothing.
    ''' </summary>
    Public Shadows Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        ' Bindings that have not resolved yet pass Nothing or UnsetValue, and both cases yield a
        ' placeholder day instead of failing.
        If values(0) Is Nothing Or values(1) Is Nothing Then
            Return New Clinic.ViewModel.CalendarDay
        End If
        If values(0) Is System.Windows.DependencyProperty.UnsetValue _
         Or values(1) Is System.Windows.DependencyProperty.UnsetValue Then
            Return New Clinic.ViewModel.CalendarDay
        End If

        Dim _CalendarNode As ViewModel.Node = TryCast(values(0), ViewModel.Node)

        ' A first value that is not a Node, or a node without a day collection, also gets the
        ' placeholder.
        If _CalendarNode Is Nothing OrElse _CalendarNode.NodeDayCollection Is Nothing Then
            Return New Clinic.ViewModel.CalendarDay
        End If

        'NOTE: the first parameter MUST be the CalendarNode so we can properly check it's CalendarDayCollection
        Dim fc As ViewModel.ICalendarDay = (From _CalendarDay As ViewModel.ICalendarDay _
                                      In TryCast(values(0), ViewModel.Node).NodeDayCollection _
                                      Where _CalendarDay.Date.DayAtMidnight = DirectCast(values(1), Date)).FirstOrDefault

        ' Example: if exactly one day's Date.DayAtMidnight equals values(1), that day is returned.
        ' If none matches, a fresh CalendarDay is returned. With several matches, only the first
        ' in collection order is kept.
        If fc Is Nothing Then
            Return New Clinic.ViewModel.CalendarDay
        End If
        Return fc

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

#End Region
End Class

''' <summary>
''' Deriving from DependencyObject lets EventSubType take a binding or resource value when the
''' converter is declared in XAML.
''' </summary>
<ValueConversion(GetType(IList(Of Tormevo.Clinic.ViewModel.TimeSlot)), GetType(IList(Of Tormevo.Clinic.ViewModel.TimeSlot)))> _
Public Class FilterTimeSlots
    Inherits DependencyObject
    Implements IValueConverter

    ''' <summary>
    ''' The metadata default is Nothing, so an unset converter compares every slot's sub type
    ''' against Nothing.
    ''' </summary>
    Public Shared ReadOnly EventSubTypeProperty As DependencyProperty = _
        DependencyProperty.Register("EventSubType", _
                                    GetType(ViewModel.CalendarEventSubType), _
                                    GetType(FilterTimeSlots), _
                                    New PropertyMetadata(Nothing))

    Public Property EventSubType() As ViewModel.CalendarEventSubType
        Get
            Return GetValue(EventSubTypeProperty)
        End Get
        Set(value As ViewModel.CalendarEventSubType)
            SetValue(EventSubTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Converts the list of available time slots to only those slots that are needed for a certain cal event sub type
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' A null source yields an empty list rather than Nothing, so the target still receives a
        ' list.
        If value Is Nothing Then
            Return New List(Of Tormevo.Clinic.ViewModel.TimeSlot)
        End If

        ' A slot is kept when its EventSubType.Equals the converter's EventSubType, and the result
        ' is a new List on each call. Example: slots with sub types A, B, A and EventSubType A
        ' give a two-item list.
        Return (From _E As Clinic.ViewModel.TimeSlot In CType(value, IEnumerable(Of Clinic.ViewModel.TimeSlot)) _
            Where _E.EventSubType.Equals(Me.EventSubType)).ToList
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' Used to determine if an appointment panel is visible in the appointment panel grid control - the panel doesn't exist is the displayweek is an empty week
''' </summary>
Public Class AppointmentPanelColumnColapsed
    Implements System.Windows.Data.IMultiValueConverter

    ''' <summary>
    ''' Returns True only when values(0) is True and the sub type passed as ConverterParameter is in
    ''' the collection at values(1). Every other path returns False. Example: {True, [A, B]} with
    ''' parameter B gives True, while parameter C, or values(0) False, gives False.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        If values Is Nothing Then Return False
        ' Two values are needed because values(0) is the flag and values(1) the sub type list.
        If values.Count < 2 Then Return False
        If Not CBool(values(0)) Then Return False

        ' get parameter vals
        Dim _appointmentSubTypes As System.Collections.Generic.IEnumerable(Of Clinic.ViewModel.CalendarEventSubType)
        Dim _currentAppointmentSubType As Clinic.ViewModel.CalendarEventSubType
        _appointmentSubTypes = TryCast(values(1), System.Collections.Generic.IEnumerable(Of Clinic.ViewModel.CalendarEventSubType))
        If _appointmentSubTypes Is Nothing Then Return False
        ' TryCast turns a ConverterParameter of another type, or no parameter, into Nothing, which
        ' returns False.
        _currentAppointmentSubType = TryCast(parameter, Clinic.ViewModel.CalendarEventSubType)
        If _currentAppointmentSubType Is Nothing Then Return False

        ' Contains uses the default equality comparer of CalendarEventSubType.
        If _appointmentSubTypes.Contains(_currentAppointmentSubType) Then
            Return True
        Else 'return false if adm event has no availability
            Return False
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class

''' <summary>
''' Combines multiple lists into one
''' </summary>
Public Class CombineListsToObservableCollectionSummary(Of T)
    Implements System.Windows.Data.IMultiValueConverter

#Region " IMultiValueConverter implementation "


    ''' <summary>
    ''' Keeps only the values that are ThreadSafeObservableCollection(Of T). Nothing, UnsetValue and
    ''' other types are dropped, and the remaining collections go to the ObservableCollectonSummary
    ''' constructor in binding order.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Return New Framework.ObservableCollectonSummary(Of T)(values.OfType(Of Framework.ThreadSafeObservableCollection(Of T)))
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

#End Region

End Class

''' <summary>
''' Combines events into one list
''' </summary>
Public Class CombineListsToObservableCollectionSummaryAddGroupAndResources
    Implements System.Windows.Data.IMultiValueConverter

#Region " IMultiValueConverter implementation "

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Same as the generic converter fixed to CalendarEvent: non-matching values are skipped,
        ' and the matching collections are passed to the summary in binding order.
        Dim _calendarEventSummary As New Framework.ObservableCollectonSummary(Of Clinic.ViewModel.CalendarEvent)(values.OfType(Of Tormevo.Framework.ThreadSafeObservableCollection(Of Clinic.ViewModel.CalendarEvent)))
        Return _calendarEventSummary
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

#End Region


End Class

''' <summary>
''' Used to determine if the summary panel should display data, or viewing a month
''' </summary>
Public Class ConvertCalendarViewStateToBool
    Implements System.Windows.Data.IMultiValueConverter

#Region " IMultiValueConverter implementation "

    ''' <summary>
    ''' Returns True only when the month button (values(0)) is unchecked and the view mode
    ''' (values(1)) is Month, and any other combination returns False. Example: {False, Month, x}
    ''' gives True, and {True, Month, x} gives False.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Three values are required even though only the first two are read, and a shorter or null
        ' array returns True.
        If values Is Nothing OrElse values.Count < 3 Then
            Return True
        End If

        Dim _IsMonthItemButtonChecked As Boolean = CBool(values(0))
        ' DirectCast requires values(1) to already be a CalendarViewMode.
        Dim _CalendarViewMode As ViewModel.CalendarViewMode = DirectCast(values(1), ViewModel.CalendarViewMode)

        If _IsMonthItemButtonChecked = False And _CalendarViewMode = ViewModel.CalendarViewMode.Month Then
            Return True
        End If

        Return False
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

#End Region

End Class

''' <summary>
''' Returns a list collection summary based on the collection list passed in
''' </summary>
Public Class ConvertCalenderEventsListsByResource
    Implements System.Windows.Data.IMultiValueConverter

#Region " IMultiValueConverter implementation "


    ''' <summary>
    ''' Gives the same result as CombineListsToObservableCollectionSummaryAddGroupAndResources: the
    ''' CalendarEvent collections among the values, in order, form one summary.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        ' get events

        Dim _calendarEventsList = New Framework.ObservableCollectonSummary(Of Clinic.ViewModel.CalendarEvent)(values.OfType(Of Tormevo.Framework.ThreadSafeObservableCollection(Of Clinic.ViewModel.CalendarEvent)))


        Return _calendarEventsList

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

#End Region

End Class

''' <summary>
''' Empty day is determined by number of days and lack of events 
''' </summary>
Public Class ConvertEmptyDay
    Implements System.Windows.Data.IMultiValueConverter

#Region " IMultiValueConverter implementation "

    ''' <summary>
    ''' Returns False only for a month view with no True Boolean among the values. Fewer than three
    ''' values, no CalendarViewMode, or a non-month mode all return True. Example: {Month, False,
    ''' False} gives False, and {Month, False, True} gives True.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        If values.Length < 3 Then
            Return True
        End If

        ' if count is 0 then this is a list of events
        If values.OfType(Of Tormevo.Clinic.ViewModel.CalendarViewMode).Count = 0 Then
            Return True
        End If

        ' The mode tested is the first CalendarViewMode found anywhere in values, which need not
        ' be values(0).
        If Not values.OfType(Of Tormevo.Clinic.ViewModel.CalendarViewMode).ElementAtOrDefault(0) = Tormevo.Clinic.ViewModel.CalendarViewMode.Month Then
            Return True
        End If

        ' evaluate list
        Return values.OfType(Of Boolean).Where(Function(d) d).Count > 0

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function


#End Region

End Class

''' <summary>
''' Converts events to single thread safe observable collection
''' </summary>
Public Class ConvertEventsToThreadSafeObservableCollectionRemovingNullsAddingResources
    Implements System.Windows.Data.IMultiValueConverter

#Region " IMultiValueConverter implementation "


    ''' <summary>
    ''' Stamps each CalendarEvent among the values with data from the ConverterParameter, then
    ''' returns them all in a new ThreadSafeObservableCollection. The events are changed in place,
    ''' so the stamp stays on the shared view-model objects each time the binding re-evaluates.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        ' add resource and group
        If TypeOf parameter Is Tormevo.Clinic.ViewModel.ICalendarSummary Then
            ' Branches are tested in this order, so a parameter that also implements IResourceDay
            ' or ICalendarDay takes only this first branch. A parameter matching none of the three
            ' interfaces leaves the events untouched.
            Dim _calendarSummary As Tormevo.Clinic.ViewModel.ICalendarSummary = DirectCast(parameter, Tormevo.Clinic.ViewModel.ICalendarSummary)
            For Each _calEvent As Tormevo.Clinic.ViewModel.CalendarEvent In (From _e As Tormevo.Clinic.ViewModel.CalendarEvent In values.OfType(Of Tormevo.Clinic.ViewModel.CalendarEvent) Where _e IsNot Nothing)
                _calEvent.Group = _calendarSummary.Group
            Next
        ElseIf TypeOf parameter Is Tormevo.Clinic.ViewModel.IResourceDay Then
            Dim _ResourceDay As Tormevo.Clinic.ViewModel.IResourceDay = DirectCast(parameter, Tormevo.Clinic.ViewModel.IResourceDay)
            ' One list is built per call, and that same instance is assigned to every event. It
            ' holds the day's resource, or stays empty when the day has none.
            Dim _resources As IList(Of Tormevo.Clinic.ViewModel.CalendarResource) = New List(Of Tormevo.Clinic.ViewModel.CalendarResource)
            If _ResourceDay.Resource IsNot Nothing Then
                _resources.Add(_ResourceDay.Resource)
            End If
            For Each _calEvent As Tormevo.Clinic.ViewModel.CalendarEvent In (From _e As Tormevo.Clinic.ViewModel.CalendarEvent In values.OfType(Of Tormevo.Clinic.ViewModel.CalendarEvent) Where _e IsNot Nothing)
                ' Replaces whatever Resources list the event already had.
                _calEvent.Resources = _resources
                _calEvent.Group = _ResourceDay.Group
            Next
        ElseIf TypeOf parameter Is Tormevo.Clinic.ViewModel.ICalendarDay Then
            Dim _CalendarDay As Tormevo.Clinic.ViewModel.ICalendarDay = DirectCast(parameter, Tormevo.Clinic.ViewModel.ICalendarDay)
            For Each _calEvent As Tormevo.Clinic.ViewModel.CalendarEvent In (From _e As Tormevo.Clinic.ViewModel.CalendarEvent In values.OfType(Of Tormevo.Clinic.ViewModel.CalendarEvent) Where _e IsNot Nothing)
                _calEvent.Group = _CalendarDay.Group
            Next
        End If

        ' Every CalendarEvent in values goes into the collection in binding order, whether or not
        ' a branch above stamped it, and non-event values are left out.
        Dim _observableCollection As Object = New Framework.ThreadSafeObservableCollection(Of Clinic.ViewModel.CalendarEvent)( _
                                                                                values.OfType(Of Clinic.ViewModel.CalendarEvent).ToList)

        Return _observableCollection

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

#End Region

End Class

End Namespace
