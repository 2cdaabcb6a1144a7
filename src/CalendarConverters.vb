' Supplies WPF binding converters for a calendar screen: time labels for hour rows, view-mode
' tests that drive toggle buttons and panel visibility, a multi-binding lookup of the day object
' for a date, ratio scaling, visibility-to-row-size mapping, currency text and an attendee
' summary. Each class stands alone and keeps no state between calls. Where ConvertBack throws, the
' converter can only serve one-way bindings; the view-mode boolean, ratio, grid-length and
' currency converters also convert back. Date and currency text follow the thread's current
' culture rather than the culture argument.
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Text
Public Class CalendarTimePresenterDateTimeToStringConverter
    Implements IValueConverter


    ''' <summary>
    ''' Hour rows get a full label and other rows only their minutes: 14:00 gives "2 PM", with the
    ''' designator taken from the current culture and upper-cased, while 14:30 gives ":30". Null,
    ''' non-DateTime input and Date.MinValue all give an empty string, so an unset time shows
    ''' nothing.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then Return String.Empty

        If TypeOf value Is DateTime Then
            Dim aDateTime = DirectCast(value, DateTime)

            If aDateTime = Date.MinValue Then Return String.Empty
            If aDateTime.Minute = 0 Then
                Dim returnString As String = aDateTime.ToString("h tt").ToUpper
                Return returnString
            Else
                Dim returnPartialString As String = String.Format(":{0}", aDateTime.ToString("mm"))
                Return returnPartialString
            End If
        Else
            Return String.Empty
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class


Public Class CalendarViewModeToBooleanConverter
    Implements IValueConverter

    ''' <summary>
    ''' Compares the mode's name with the parameter, ignoring case: value Month with parameter
    ''' "month" gives True. CInt converts the boxed enum and the result is cast back to
    ''' CalendarViewMode. A number outside the enum's members has that number as its ToString, so it
    ''' matches no name. A null parameter compares unequal and gives False.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim sourceValue As CalendarViewMode = CInt(value)
        Dim paramValue As String = CStr(parameter)

        Return String.Compare(paramValue, sourceValue.ToString(), True) = 0
    End Function


    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' An unchecked button leaves the source value as it is; a checked one's parameter picks the
        ' mode. A null or unparsable parameter falls back to Month.
        If Not CBool(value) Then Return Binding.DoNothing
        Dim valStr As String = CStr(parameter)
        Dim returnVal As CalendarViewMode

        ' TryParse also ignores case, so the same parameter string selects the mode here that
        ' Convert matches against.
        If [Enum].TryParse(valStr, True, returnVal) Then
            Return returnVal
        Else
            Return CalendarViewMode.Month
        End If
    End Function
End Class

''' <summary>
''' Looks up the day object for a date in a multi-binding: values(0) is the collection of days and
''' values(1) the date, which must hold a DateTime once the guard passes. With no parameter the
''' matching day itself is returned; with one, the parameter is a property path read from that day.
''' When no day matches, a new CalendarDay holding the date is returned instead of Nothing.
''' </summary>
<ValueConversion(GetType(IList(Of ICalendarDay)), GetType(ICalendarDay))>
Public Class CalendarDayFromDateMultiValueConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object,
        ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

        ' Returns Nothing when either value is null or DependencyProperty.UnsetValue, or when the
        ' first value is not a sequence of days.
        If Not ((TypeOf values(0) Is IEnumerable(Of ICalendarDay)) AndAlso
            values(0) IsNot Nothing AndAlso values(1) IsNot Nothing AndAlso values(0) IsNot DependencyProperty.UnsetValue) OrElse
                values(1) Is DependencyProperty.UnsetValue Then
            Return Nothing
        End If

        Dim thisDate As DateTime = DirectCast(values(1), DateTime)

        For Each day As ICalendarDay In CType(values(0), IEnumerable(Of ICalendarDay))
            ' Only the calendar date is compared, so a values(1) of 09:15 matches that day's entry
            ' whatever its time. Null entries are skipped, and if the list holds duplicates the
            ' first match wins.
            If day IsNot Nothing AndAlso Date.Compare(day.Date.DayAtMidnight(), thisDate.Date.DayAtMidnight()) = 0 Then
                If parameter Is Nothing Then
                    Return day
                Else
                    Dim propertyName As String = CStr(parameter)
                    ' The value read from the matched day through the property path is returned in
                    ' place of the day.
                    Return UIExtentionMethods.GetPropertyFromPath(day, propertyName)
                End If
            End If
        Next


        ' The placeholder is returned as a whole day even when a parameter is set, since the
        ' property path is applied only to matched days.
        Return New CalendarDay() With {.Date = thisDate}
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class


''' <summary>
''' Uses the same case-insensitive name match as the boolean converter, giving Visible on a match
''' and Collapsed otherwise.
''' </summary>
Public Class CalendarViewModeToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim sourceValue As CalendarViewMode = CInt(value)
        Dim paramValue As String = CStr(parameter)

        Return If(String.Compare(paramValue, sourceValue.ToString(), True) = 0, Visibility.Visible, Visibility.Collapsed)

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

<ValueConversion(GetType(Double), GetType(Double), ParameterType:=GetType(Double))>
Public Class ConvertAsRatio
    Implements IValueConverter

    ''' <summary>
    ''' Multiply (Convert) the source (double) by the ratiovalue (the parameter) 
    ''' </summary>
    ''' <param name="parameter">a ratio that will be used to multiply the source</param>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A value of 200 with a parameter of 0.5 gives 100, and ConvertBack turns 100 back into
        ' 200, so a two-way binding round-trips. A string parameter from markup is parsed by CDbl
        ' using the current culture.
        Return CDbl(value) * CDbl(parameter)
    End Function

    ''' <summary>
    ''' Divide (Convert) the double value from the source object (presumably representing some deltaY ChangedEvent)
    ''' </summary>
    ''' <param name="parameter">The value to divide this by</param>
    ''' <returns>The double value to apply to the target</returns>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Return CDbl(value) / CDbl(parameter)
    End Function

End Class


<ValueConversion(GetType(Visibility), GetType(GridLength), ParameterType:=GetType(Visibility))>
Public Class ConvertVisibilityToGridLength
    Implements IValueConverter

    ' Zero GridLength if target is collapsed (when value is NOT visible)
    ' Use parameter if specified, otherwise, the default GridLength
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Only Collapsed gives a zero length; Hidden and Visible both yield the parameter's
        ' length. IIf evaluates both branches before choosing, so the parameter is converted on
        ' every call.
        Return IIf(CType(value, Visibility) = Visibility.Collapsed, New GridLength(0), CType(parameter, GridLength))
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()  ' We should never need to do this
    End Function

End Class

''' <summary>
''' Works from the GridLength side: Convert turns a length into Visibility and ConvertBack turns
''' Visibility back into a length.
''' </summary>
<ValueConversion(GetType(GridLength), GetType(Visibility), ParameterType:=GetType(Visibility))>
Public Class ConvertVisibilityToGridLengthFromTarget
    Implements IValueConverter

    ' Collapsed when the source GridLength is zero, otherwise Visible
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim lSource As GridLength = CType(value, GridLength)
        ' Only the numeric Value is tested, not the unit, so a star or pixel length of 0 collapses
        ' either way, while any non-zero length such as 2* is Visible.
        Return IIf(lSource.Value = 0, Visibility.Collapsed, Visibility.Visible)
    End Function


    ' Zero GridLength if target is collapsed (when value is NOT visible)
    ' Use parameter if specified, otherwise, the default GridLength
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' A collapsed target writes 0 back, which Convert then reads as Collapsed, so the two
        ' directions agree.
        Return IIf(CType(value, Visibility) = Visibility.Collapsed, New GridLength(0), CType(parameter, GridLength))
    End Function

End Class

Public Class CurrencyValueConverter
    Implements IValueConverter

    ''' <summary>
    ''' Convert the object value (a decimal expected to represent a currency or large number) 
    ''' to a string.
    ''' </summary>
    ''' <param name="value">The value to be converted</param>
    ''' <returns>if value is 1000 or less, it looks like: $999.00 <br />
    ''' otherwise, it looks like: $2,000 </returns>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            ' The cut-off is strictly above 1000: 1000 itself gives "$1,000.00" while 1000.6 gives
            ' "$1,001", because C0 rounds to whole units. The examples assume a US culture.
            If CDec(value) > 1000 Then
                Return CDec(value).ToString("C0")
            Else
                Return CDec(value).ToString("C2")
            End If
        Catch ex As Exception
        End Try
        ' A value CDec cannot convert is handed back unchanged; a null value converts to 0 and
        ' shows as zero currency.
        Return value
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Try
            Return CDec(value)
        Catch ex As Exception
        End Try
        Return value
    End Function
End Class


Public Class CalendarEventAttendeesToFirstNameListConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Anything that is not a sequence of contacts, including null, gives Nothing rather than
        ' text.
        If Not TypeOf value Is IEnumerable(Of CalendarContact) Then Return Nothing

        Dim sourceList As IList(Of CalendarContact) = DirectCast(value, IList(Of CalendarContact))
        Dim returnString As New StringBuilder

        ' The result depends on the number of distinct last names. An empty list gives "No
        ' Attendees". If every attendee shares one last name, their first names are joined, so
        ' contacts with first names A, B and C give "A, B, C". With two or more distinct last
        ' names only a count remains, so four attendees give "Plus 3 more." A null last name
        ' counts as one distinct value.
        Dim distinctLastNameCount As Integer = sourceList.Select(Function(contact) contact.LastName).Distinct().Count()

        If distinctLastNameCount > 0 Then
            If distinctLastNameCount = 1 Then 'if there's one, get the name of each of them
                For Each thisAttendee As CalendarContact In sourceList
                    returnString.Append(thisAttendee.FirstName & ", ")
                Next
                ' At least one contact was appended, so the buffer ends in ", " and cutting the
                ' last two characters stays in range.
                Return returnString.ToString.Substring(0, returnString.Length - 2)
            Else
                returnString.AppendFormat("Plus {0} more.", (sourceList.Count - 1).ToString())
            End If
        Else
            returnString.Append("No Attendees")
        End If

        Return returnString.ToString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
