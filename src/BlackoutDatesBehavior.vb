' Attached property that fills a DatePicker's BlackoutDates from a bound list, turning each date
' into a one-day CalendarDateRange. The date currently selected in the picker is first removed
' from the list, because WPF throws when a blackout range covers the selected date.
Imports System.Windows
Imports System.Windows.Controls

Public Class BlackoutDatesBehavior

  ''' <summary>
  ''' Two-way binding is the default. Non-DatePicker targets are ignored by the callback.
  ''' </summary>
  Public Shared ReadOnly BlackoutDatesProperty As DependencyProperty = DependencyProperty.RegisterAttached("BlackoutDates", _
                                                                                                        GetType(IList(Of DateTime)), _
                                                                                                        GetType(BlackoutDatesBehavior), _
                                                                                                        New FrameworkPropertyMetadata( _
                                                                                                          Nothing, _
                                                                                                          FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, _
                                                                                                          AddressOf OnBlackoutDatesPropertyChanged))

  Public Shared Function GetBlackoutDates(ByVal obj As DependencyObject) As IList(Of DateTime)
    Return CType(obj.GetValue(BlackoutDatesProperty), IList(Of DateTime))
  End Function

  Public Shared Sub SetBlackoutDates(ByVal obj As DependencyObject, ByVal value As IList(Of DateTime))
    obj.SetValue(BlackoutDatesProperty, value)
  End Sub

  Private Shared Sub OnBlackoutDatesPropertyChanged(ByVal obj As DependencyObject, _
  ByVal e As DependencyPropertyChangedEventArgs)
    Dim datePicker As DatePicker = TryCast(obj, DatePicker)

    If datePicker Is Nothing Then Return

    ' Only a List(Of DateTime) is accepted. Any other IList, such as an array, gives Nothing and
    ' leaves the picker with no blackout dates.
    Dim dates As List(Of DateTime) = TryCast(e.NewValue, List(Of DateTime))

    If dates Is Nothing Then
      dates = New List(Of DateTime)
    End If

    ' Zero ticks equals DateTime.MinValue, which is treated here as no selection.
    If datePicker.SelectedDate.HasValue AndAlso datePicker.SelectedDate.Value.Ticks <> 0 Then
      If dates.Contains(datePicker.SelectedDate.Value) Then
        ' This edits the bound list itself, and every copy is removed. For example, a list with
        ' day X twice and day Y, with X selected, ends up holding only Y.
        dates.RemoveAll(Function(_Date) _Date = datePicker.SelectedDate.Value)

      End If
    End If
    ' Clearing first keeps dates from the previous list from remaining blacked out.
    datePicker.BlackoutDates.Clear()

    If dates.Count > 0 Then
      For Each _Date As DateTime In dates
        datePicker.BlackoutDates.Add(New CalendarDateRange(_Date))
      Next
    End If
  End Sub


End Class
