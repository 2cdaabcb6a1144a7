' Holds WPF value converters for bindings: each class turns a bound source value into what a
' control shows and, where it supports a reverse direction, turns user input back into a source
' value. Several compare the value with the ConverterParameter and give a Boolean, a Visibility or
' a brush. Others format or parse decimals, percentages, time spans and nullable numbers.
' InvalidInputConverter sends both directions through one private routine keyed on the target
' type, so input that fails to convert becomes an empty or zero value instead of an exception. The
' classes share no state with each other, and BlockingConverter is the one that keeps a value
' between calls, held per instance.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports Tormevo.Clinic.ViewModel
''' <summary>
''' Multi-binding converter that sizes a child from its parent's bound size minus the parent's
''' margin and padding, for example 300 - (20 + 10) = 270.
''' </summary>
Public Class ConvertContainerHeightOrWidthToContainers
Implements IMultiValueConverter
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' With no values at all there is nothing to size from, so the binding fails loudly instead
        ' of producing a size.
        If values Is Nothing Then
            Throw New NullReferenceException("ConvertContainerHeightOrWidthToContainers: No Bindings Found.")
        End If
        ' The three bindings are read by position, so their order in XAML must match the indexes
        ' used below.
        If values.Count <> 3 Then
            Throw New Exception("ConvertContainerHeightOrWidthToContainers: Invalid Number of Bindings." & vbCrLf & "Actual Bindings Count: " & values.Count.ToString & vbCrLf & "Valid Bindings Are:" & vbCrLf & "Binding 1: Parent's ActualHeight" & vbCrLf & "Binding 2: Parent's Margin" & vbCrLf & "Binding 3: Parent's Padding")
        End If
        ' With no ConverterParameter the converter takes the "Height" case.
        If parameter Is Nothing Then
            parameter = "Height"
        End If
        Dim parentActualHeight As Integer = CType(values(0), Integer)
        Dim parentMargin As Thickness = CType(values(1), Thickness)
        Dim parentPadding As Thickness = CType(values(2), Thickness)
        Select Case CType(parameter, String)
            Case "Height"
                ' Math.Max clamps the result at zero, so margins and padding larger than the
                ' parent give 0.0 rather than a negative size. The 0.0 literal also makes the
                ' result a Double.
                Return Math.Max(parentActualHeight - (parentMargin.Height + parentPadding.Height), 0.0)
            Case "Width"
                Return Math.Max(parentActualHeight - (parentMargin.Width + parentPadding.Width), 0.0)
            Case Else
                ' Any parameter other than the exact, case-sensitive strings "Height" or "Width"
                ' throws.
                Throw New Exception("ConvertContainerHeightOrWidthToContainers: Invalid Parameter")
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

''' <summary>
''' Shows the target only what the target itself last pushed back, so later changes from the source
''' are never shown.
''' </summary>
Public Class BlockingConverter
    Implements IValueConverter
    ''' <summary>
    ''' Holds the last value written back. It is Nothing until the first ConvertBack, so the target
    ''' shows Nothing until then.
    ''' </summary>
    Public lastValue As Object
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' The incoming source value is ignored.
        Return lastValue
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The value is remembered before it is passed through to the source unchanged, so the next
        ' Convert shows it again.
        lastValue = value
        Return value
    End Function
End Class

Public Class ConvertToTrueIfNotValueEqualsParameter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Object.Equals also handles Nothing on either side. The parameter is usually a string
        ' from XAML, so a non-string value does not equal it. For example, the Integer 1 against
        ' the parameter "1" gives True here.
        Return Not Object.Equals(value, parameter)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException
    End Function
End Class

Public Class ConvertToVisibleIfNotValueEqualsParameter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Collapsed rather than Hidden, so an element whose value equals the parameter takes up no
        ' layout space.
        If Not Object.Equals(value, parameter) Then
            Return Visibility.Visible
        Else
            Return Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException
    End Function
End Class

Public Class ConvertToVisibleIfValueEqualsParameter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Inverse of the previous converter: visible only on a match under Object.Equals, which
        ' compares by type as well as value.
        If Object.Equals(value, parameter) Then
            Return Visibility.Visible
        Else
            Return Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException
    End Function
End Class

Public Class BooleanToGrayBlackConverter
	Implements IValueConverter

	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		' CBool(Nothing) is False in Visual Basic, so an unset value gets the gray brush. A new
		' brush is created on each call.
		If CBool(value) Then
			Return New SolidColorBrush(Colors.Black)
		End If

		Return New SolidColorBrush(Colors.Gray)
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Return Nothing
	End Function
End Class

'this will false unless the value matches parameter
'  parameter should always be "Yes" "No"
'  value can be true/false/null
Public Class DataSharingConsentConverterAllowNothing
	Implements IValueConverter

    ''' <summary>
    ''' Binds a three-state consent value to a pair of radio buttons. The parameter names which
    ''' button this binding serves.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' An unset consent leaves both the "Yes" and the "No" buttons unchecked.
        If value Is Nothing Then
            Return False
        End If

        ' The False argument makes the comparison case-sensitive, so "yes" does not match. True
        ' checks only the "Yes" button.
        If CBool(value) AndAlso String.Compare(CType(parameter, String), "Yes", False) = 0 Then
            Return True
        End If

        ' False checks only the "No" button.
        If Not CBool(value) AndAlso String.Compare(CType(parameter, String), "No", False) = 0 Then
            Return True
        End If

        Return False
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' A Nothing from the control writes False to the source.
        If value Is Nothing Then
            Return False
        End If

        ' An unchecked button leaves the source value as it is. For a checked one, anything other
        ' than "No" gives True.
        If Not CBool(value) Then Return Binding.DoNothing
        ' Example: checking the "No" button writes False, and checking the "Yes" button writes
        ' True.
        Return String.Compare(CType(parameter, String), "No") <> 0
    End Function
End Class

''' <summary>
''' Lets a user type a percentage that is stored as a fraction. The display direction passes the
''' value through untouched.
''' </summary>
Public Class DecimalPercentageConverter
	Implements IValueConverter

	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		Return value
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		' The value is parsed only when the source property is Decimal. Any other target, or
		' Nothing, goes back as it came.
		If targetType IsNot GetType(Decimal) OrElse value Is Nothing Then
			Return value
		End If

		Dim stringFromView As String = value.ToString()

		' A blank or whitespace-only field stores zero rather than failing.
		If String.IsNullOrWhiteSpace(stringFromView) Then
			Return Decimal.Zero
		End If

		' Trailing percent symbols of the binding's culture are removed, so "12.5%" becomes
		' "12.5".
		stringFromView = stringFromView.TrimEnd(culture.NumberFormat.PercentSymbol.ToCharArray())

		' Starts at zero. TryParse also leaves zero when parsing fails, so unparsable text stores
		' 0.
		Dim toReturn As Decimal = Nothing

		' TryParse without a provider uses the current thread's culture, not the culture passed
		' in. Example: "12.5%" parses to 12.5 and is stored as 0.125.
		If (Decimal.TryParse(stringFromView, toReturn)) Then
			toReturn = toReturn / 100
		End If

		Return toReturn
	End Function
End Class

''' <summary>
''' Shows a decimal as a whole number when it has no fraction and with four decimal places
''' otherwise.
''' </summary>
Public Class DecimalToStringConverter4
	Implements IValueConverter

	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		Try
			If value IsNot Nothing Then
				Dim theDecimal As Decimal = CType(value, Decimal)
				' A zero remainder from Mod 1 means no fractional part, so 3.0000 displays as "3".
				If theDecimal Mod 1 = 0.0 Then
					Return CType(theDecimal, Int32).ToString()
				End If
				' Example: 2.5 displays as "2.5000" and 1.23456 as "1.2346".
				Return String.Format("{0:0.0000}", theDecimal)
			End If
		Catch ex As Exception

		End Try

		Return value
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Try
			' The text goes back through Visual Basic's CType conversion to Decimal. Text that
			' cannot convert is returned unchanged to the binding.
			Return CType(value, Decimal)
		Catch ex As Exception

		End Try

		Return value
	End Function
End Class

Public Class FirstNotNullMultiValueConverter
Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Returns the first bound value that is not Nothing, or Nothing when every value is
        ' Nothing. WPF's unset-value marker is not Nothing, so an unresolved binding counts as a
        ' value here.
        Return values.Where((Function(_Item) Not (_Item Is Nothing))).FirstOrDefault()
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

''' <summary>
''' Converts between a control and its source in both directions through one routine chosen by
''' target type. Input that fails to convert becomes an empty or zero value instead of an exception
''' reaching the binding.
''' </summary>
Public Class InvalidInputConverter
    Implements IValueConverter

    ''' <summary>
    ''' True only for closed Nullable(Of T) types, such as Integer?. These types take the branch
    ''' that maps failed input to Nothing.
    ''' </summary>
    Private Function IsNullable(ByVal targetType As Type) As Boolean
        Return targetType IsNot Nothing AndAlso _
           targetType.IsGenericType AndAlso _
           targetType.GetGenericTypeDefinition().Equals(GetType(Nullable(Of )))
    End Function

    ''' <summary>
    ''' A lone "." becomes "0.", so a field where the user has only typed the decimal point converts
    ''' to zero where the culture uses "." as the separator. The change is applied only for the
    ''' Decimal?, Double? and Single? targets.
    ''' </summary>
    Private Function CleanNumber(ByVal value As Object) As Object
        If TypeOf value Is String AndAlso CStr(value) = "." Then
            value = "0."
        End If
        Return value
    End Function

    ''' <summary>
    ''' ConverterParameter and culture are not used. The Visual Basic conversion functions do all
    ''' the parsing.
    ''' </summary>
    Private Function Convert(ByVal value As Object, ByVal targetType As Type) As Object

        If IsNullable(targetType) Then
            ' Nothing stays Nothing for every nullable target, so clearing a field clears the
            ' source.
            If value Is Nothing Then
                Return Nothing
            ElseIf targetType.Equals(GetType(Nullable(Of Boolean))) Then
                Try
                    Return New Nullable(Of Boolean)(CBool(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of Byte))) Then
                Try
                    Return New Nullable(Of Byte)(CByte(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of Char))) Then
                Try
                    Return New Nullable(Of Char)(CChar(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of Date))) Then
                Try
                    Dim toReturn As New Nullable(Of Date)(CDate(value))
                    ' Date.MinValue is treated as no date, so a conversion that yields it still
                    ' leaves the nullable empty.
                    If toReturn = Date.MinValue Then toReturn = Nothing
                    Return toReturn
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of Decimal))) Then
                Try
                    value = CleanNumber(value)
                    Return New Nullable(Of Decimal)(CDec(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of Double))) Then
                Try
                    value = CleanNumber(value)
                    Return New Nullable(Of Double)(CDbl(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of Short))) Then
                Try
                    Return New Nullable(Of Short)(CShort(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of Integer))) Then
                Try
                    Return New Nullable(Of Integer)(CInt(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of Long))) Then
                Try
                    Return New Nullable(Of Long)(CLng(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of Single))) Then
                Try
                    value = CleanNumber(value)
                    Return New Nullable(Of Single)(CSng(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of UShort))) Then
                Try
                    Return New Nullable(Of UShort)(CUShort(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of UInteger))) Then
                Try
                    Return New Nullable(Of UInteger)(CUInt(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            ElseIf targetType.Equals(GetType(Nullable(Of ULong))) Then
                Try
                    Return New Nullable(Of ULong)(CULng(value))
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                ' A nullable of any type not listed above throws rather than guessing a
                ' conversion.
                Throw New NotSupportedException()
            End If
        Else
            ' A non-nullable target falls back to that type's zero or default value when
            ' conversion fails. For example, "abc" bound to an Integer source stores 0.
            Select Case Type.GetTypeCode(targetType)
                Case TypeCode.Boolean
                    Try
                        Return CBool(value)
                    Catch ex As Exception
                        Return False
                    End Try
                Case TypeCode.Byte
                    Try
                        Return CByte(value)
                    Catch ex As Exception
                        Return CByte(0)
                    End Try
                Case TypeCode.Char
                    Try
                        Return CChar(value)
                    Catch ex As Exception
                        Return CChar(String.Empty)
                    End Try
                Case TypeCode.DateTime
                    Try
                        Return CDate(value)
                    Catch ex As Exception
                        ' A failed date conversion stores Date.MinValue. This is the same value
                        ' the nullable branch treats as empty.
                        Return Date.MinValue
                    End Try
                ' DBNull and Empty type codes produce Nothing without trying any conversion.
                Case TypeCode.DBNull
                    Return Nothing
                Case TypeCode.Decimal
                    Try
                        Return CDec(value)
                    Catch ex As Exception
                        Return Decimal.Zero
                    End Try
                Case TypeCode.Double
                    Try
                        Return CDbl(value)
                    Catch ex As Exception
                        Return 0.0
                    End Try
                Case TypeCode.Empty
                    Return Nothing
                Case TypeCode.Int16
                    Try
                        Return CShort(value)
                    Catch ex As Exception
                        Return CShort(0)
                    End Try
                Case TypeCode.Int32
                    Try
                        Return CInt(value)
                    Catch ex As Exception
                        Return 0
                    End Try
                Case TypeCode.Int64
                    Try
                        Return CLng(value)
                    Catch ex As Exception
                        Return 0L
                    End Try
                Case TypeCode.SByte
                    Try
                        Return CSByte(value)
                    Catch ex As Exception
                        Return CSByte(0)
                    End Try
                Case TypeCode.Single
                    Try
                        Return CSng(value)
                    Catch ex As Exception
                        Return 0.0F
                    End Try
                Case TypeCode.String
                    Try
                        ' Decimals are formatted with up to 28 optional fraction digits, which
                        ' drops trailing zeros. For example, 1.500 shows as "1.5" and 2.000 shows
                        ' as "2".
                        If TypeOf value Is Decimal Then
                            Return CType(value, Decimal).ToString("0.############################")
                        ElseIf TypeOf value Is Decimal? Then
                            Return CType(value, Decimal?).Value.ToString("0.############################")
                        Else
                            Return CStr(value)
                        End If
                    Catch ex As Exception
                        Return String.Empty
                    End Try
                Case TypeCode.UInt16
                    Try
                        Return CUShort(value)
                    Catch ex As Exception
                        Return CUShort(0)
                    End Try
                Case TypeCode.UInt32
                    Try
                        Return CUInt(value)
                    Catch ex As Exception
                        Return 0UI
                    End Try
                Case TypeCode.UInt64
                    Try
                        Return CULng(value)
                    Catch ex As Exception
                        Return 0UL
                    End Try
                Case Else
                    ' Object and other type codes not listed above throw NotSupportedException.
                    Throw New NotSupportedException()
            End Select
        End If

    End Function

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' The display direction uses the same routine, keyed on the control property's type.
        Return Convert(value, targetType)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The write-back direction is keyed on the source property's type, so one instance serves
        ' both directions.
        Return Convert(value, targetType)
    End Function
End Class

''' <summary>
''' Decides whether a grid row may be removed: only a real item, with the bound flag at index 1 set,
''' qualifies.
''' </summary>
Public Class MultiConvertEditableItemAsBooleanRemovable
Implements IMultiValueConverter
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' With fewer than two bindings the converter answers False instead of indexing past the
        ' array.
        If values.Count < 2 Then Return False
        ' Index 1 is the permission flag and index 0 is the row item. Rows whose text is the
        ' new-item placeholder are never removable, because they are not data yet.
        Return CBool(values(1)) AndAlso values(0) IsNot Nothing AndAlso values(0).ToString <> "{DataGrid.NewItemPlaceholder}" AndAlso values(0).ToString <> "{NewItemPlaceholder}"
    End Function
    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

''' <summary>
''' Shows a Decimal? as text, with an empty field for no value, and turns text back into a nullable
''' decimal.
''' </summary>
Public Class StringToNullableDecimalConverter
	Implements IValueConverter

	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		' A non-Nothing value goes through CDec first, so a boxed Integer or numeric string also
		' displays.
		Dim nullableDecimal As Decimal? = If(value Is Nothing, New Decimal?(), CDec(value))
		If nullableDecimal.HasValue Then
			' Formatted with the binding's culture, so the decimal separator follows that culture.
			Return nullableDecimal.Value.ToString(culture)
		End If

		Return String.Empty
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Dim stringFromView As String = DirectCast(value, String)

		' An empty field writes Nothing, which clears the nullable source.
		If String.IsNullOrEmpty(stringFromView) Then
			Return Nothing
		End If

		' CDec parses with the current thread's culture and throws for non-numeric text.
		Return CDec(stringFromView)
	End Function
End Class

''' <summary>
''' Formats a TimeSpan by turning it into a Date with the same ticks, so date and time format
''' strings apply.
''' </summary>
Public Class TimeSpanToStringFormatConverter
	Implements IValueConverter

	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		If value Is Nothing Then
			Return False
		End If

		' The ticks count from the start of year 1. For example, 1 hour 30 minutes with the
		' parameter "HH:mm" displays "01:30".
		Dim getDateFromTimeSpan As New Date(CType(value, TimeSpan).Ticks)

		If parameter IsNot Nothing Then
			' The ConverterParameter is the format string. Without one, Date's default ToString
			' output is shown, date part included.
			Return getDateFromTimeSpan.ToString(parameter.ToString())
		End If

		Return getDateFromTimeSpan.ToString()
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException
	End Function
End Class
