' Provides general WPF binding converters: boolean inversion, a quotient of two bound numbers,
' validation-error text and warning detection, number formatting for currency and large counts,
' full or abbreviated day names, and scaling to millions. The validation converters rely on error
' messages carrying a "MessageType:..." marker line. One strips those markers for display, and the
' others report whether a warning marker is present. The number converters swallow conversion
' failures and pass the input through unchanged in both directions. The classes share no state.
Imports System.Windows.Data
Public Class InvertBooleanValueConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Inversion is its own inverse, so ConvertBack repeats it and a two-way binding
        ' round-trips. CBool turns null into False, so a null value shows as True.
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function
End Class

Public Class ScaleMultiConverter
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' The parameter is a fallback for a zero divisor: values 300 and 0 with parameter 1 give
        ' 1.0, while 300 and 150 give 2.0 whether or not a parameter is set.
        If parameter IsNot Nothing AndAlso CDbl(values(1)) = 0 Then
            Return CDbl(parameter)
        End If
        ' A zero divisor with no parameter makes the division yield Infinity or NaN instead of an
        ' exception.
        Return CDbl(values(0)) / CDbl(values(1))
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class


Public Class ValidationErrorsToStringConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' A null value gives an empty string; a value of any other type makes the CType cast
        ' throw.
        Dim errorsFromPropertyVal As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of System.Windows.Controls.ValidationError) = CType(value, System.Collections.ObjectModel.ReadOnlyObservableCollection(Of System.Windows.Controls.ValidationError))

        If errorsFromPropertyVal Is Nothing Then Return String.Empty

        Dim delimStr As String

        delimStr = "" & Chr(13) & Chr(10)
        ' Each error's ErrorContent is joined with CRLF, so several errors appear one per line.
        Dim errors = String.Join(delimStr, (From er In errorsFromPropertyVal Select er.ErrorContent).ToArray())

        ' Marker lines are removed only when CRLF comes before them: "Name required", then CRLF
        ' and "MessageType:Warning", becomes "Name required". A marker at the very start of the
        ' first message has no CRLF before it and stays in the text.
        errors = errors.Replace("" & Chr(13) & Chr(10) & "MessageType:Warning", "").Replace("" & Chr(13) & Chr(10) & "MessageType:Erratum", "").Replace("" & Chr(13) & Chr(10) & "MessageType:Informational", "")

        Return errors
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Public Class ValidationMessageTypeConverter
    Implements System.Windows.Data.IValueConverter

    ''' <summary>
    ''' Reports True when any validation error carries the warning marker. A null value gives False,
    ''' so a control without errors reads as not warned.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return False
        End If
        Dim errorsFromPropertyVal As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of System.Windows.Controls.ValidationError) = CType(value, System.Collections.ObjectModel.ReadOnlyObservableCollection(Of System.Windows.Controls.ValidationError))

        If errorsFromPropertyVal Is Nothing Then Return String.Empty

        ' Joining the messages first lets one case-sensitive Contains check search all of them;
        ' messages marked only Erratum or Informational give False.
        Dim delimStr As String = "" & Chr(13) & Chr(10)
        Dim allErrors = String.Join(delimStr, (From er In errorsFromPropertyVal Select er.ErrorContent).ToArray())

        If allErrors.Contains("MessageType:Warning") Then
            Return True
        End If

        Return False
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Public Class ValidationMessageTypeMultiConverter
    Implements System.Windows.Data.IMultiValueConverter

    ''' <summary>
    ''' Applies the same warning test as ValidationMessageTypeConverter, but reads only values(0);
    ''' any further values in the multi-binding do not affect the result.
    ''' </summary>
    Public Function Convert(ByVal values As Object(), ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        If values Is Nothing OrElse values(0) Is Nothing Then
            Return False
        End If
        Dim errorsFromPropertyVal As Object = values(0)
        Dim vals As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of System.Windows.Controls.ValidationError) = CType(errorsFromPropertyVal, System.Collections.ObjectModel.ReadOnlyObservableCollection(Of System.Windows.Controls.ValidationError))

        If vals Is Nothing Then Return String.Empty

        Dim delimStr As String = "" & Chr(13) & Chr(10)
        Dim allErrors = String.Join(delimStr, (From er In vals Select er.ErrorContent).ToArray())

        If allErrors.Contains("MessageType:Warning") Then Return True

        Return False
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Public Class CurrencyConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            ' CLng rounds to the nearest whole number and sends halves to the even neighbour:
            ' 1234.5 gives "$1,234" and 1235.5 gives "$1,236". The $ is a literal character in
            ' this custom format, while the group separator follows the current culture.
            Return CLng(value).ToString("$##,##0")
        Catch ex As Exception

        End Try
        Return value
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Try
            ' Text that CLng can parse becomes a Long; anything else is returned as it is.
            Return CLng(value)
        Catch ex As Exception

        End Try
        Return value
    End Function
End Class

Public Class CurrencyTwoDecimalPointsConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            ' The cents are kept and shown with two decimals. For example, 12.75 gives "$12.75".
            Return CDec(value).ToString("$##,##0.00")
        Catch ex As Exception

        End Try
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

Public Class LargeIntegerConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            ' Adds group separators and drops decimals: 1234567 gives "1,234,567" in a US culture.
            ' Values outside the Long range, or that cannot convert, make CLng throw and pass
            ' through unchanged.
            Return CLng(value).ToString("#,##0")
        Catch ex As Exception

        End Try
        Return value
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Try
            Return CLng(value)
        Catch ex As Exception

        End Try
        Return value
    End Function
End Class

<ValueConversion(GetType(String), GetType(String))>
Public Class DayNameConverter
    Implements IValueConverter

    ''' <summary>
    ''' Matches the bound value against the shortest day names, and the parameter picks the form
    ''' returned: "AbbreviatedText" gives the abbreviated name, "SmallText" the shortest name, and
    ''' any other non-null parameter the full name. The three arrays are indexed alike, starting
    ''' with Sunday, so one index maps between forms. A null value or parameter, or a value that is
    ''' not a shortest name, gives Nothing. The culture argument is ignored; names come from
    ''' GetCurrentDateFormat.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim dateFormat As System.Globalization.DateTimeFormatInfo = GetCurrentDateFormat()
        Dim shortDayNames() As String = dateFormat.ShortestDayNames
        Dim abbreviateDayNames() As String = dateFormat.AbbreviatedDayNames
        Dim dayNames() As String = dateFormat.DayNames
        Dim paramValue As String = CStr(parameter)

        If paramValue IsNot Nothing AndAlso value IsNot Nothing Then
            For i As Integer = 0 To shortDayNames.Count - 1
                If shortDayNames(i) = value.ToString() Then
                    ' Return the abbreviated date if a match occurs
                    If paramValue = "AbbreviatedText" Then Return abbreviateDayNames(i)

                    ' Return the short date if a match occurs
                    If paramValue = "SmallText" Then Return shortDayNames(i)

                    ' Return the full dayName if a match occurs
                    Return dayNames(i)
                End If
            Next
        End If

        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Get the current date format based on what the current calendar is 
    ''' </summary>
    Private Shared Function GetCurrentDateFormat() As Globalization.DateTimeFormatInfo
        If TypeOf Globalization.CultureInfo.CurrentCulture.Calendar Is Globalization.GregorianCalendar Then
            'Return the current culture's date format
            Return Globalization.CultureInfo.CurrentCulture.DateTimeFormat
        Else

            'For other calendars, use the invariant culture, but use a gregorian calendar with the current culture's values
            'Loop through the optional calendars for a culture to find a Gregorian calendar.
            For Each aCal As System.Globalization.Calendar In Globalization.CultureInfo.CurrentCulture.OptionalCalendars
                If TypeOf aCal Is Globalization.GregorianCalendar Then
                    ' A CultureInfo newly built from the name has a writable DateTimeFormat,
                    ' unlike the current culture's, so its Calendar can be replaced. The calendar
                    ' comes from OptionalCalendars because a culture accepts only calendars from
                    ' that list.
                    Dim thisCult As New Globalization.CultureInfo(Globalization.CultureInfo.CurrentCulture.Name)

                    Dim fmt As System.Globalization.DateTimeFormatInfo = thisCult.DateTimeFormat
                    fmt.Calendar = aCal

                    Return fmt
                End If
            Next

            'If none was found above, use the invariant culture and a specific Gregorian calendar for it.
            Dim defaultCult As New Globalization.CultureInfo(Globalization.CultureInfo.InvariantCulture.Name)
            ' The invariant culture accepts a Gregorian calendar, so this fallback always yields a
            ' format.
            defaultCult.DateTimeFormat.Calendar = New Globalization.GregorianCalendar()
            Return defaultCult.DateTimeFormat
        End If

    End Function


End Class


Public Class DollarInMillions : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            ' Divides by 1000000, so 2,500,000 gives 2.5, and ConvertBack multiplies 2.5 back to
            ' 2,500,000. Unconvertible values pass through unchanged.
            Return CDbl(value) / 1000000
        Catch ex As Exception

        End Try
        Return value
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Try
            Return CDbl(value) * 1000000
        Catch ex As Exception

        End Try
        Return value
    End Function
End Class
