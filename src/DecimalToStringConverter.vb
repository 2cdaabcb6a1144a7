' Binding converters: one ties a Boolean to Yes/No choices named by the converter parameter; the
' other shows whole decimals without fractions and parses text back to Decimal, returning input it
' cannot convert unchanged.
Imports System.Globalization
Imports System.Windows.Data
Public Class DayCareStatusConverter
    Implements IValueConverter

    ''' <summary>
    ''' True with "Yes" or False with "No" gives True; any other pair, including an unknown
    ''' parameter, gives False.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        If CType(value, Boolean) AndAlso String.Compare(CType(parameter, String), "Yes", False) = 0 Then
            Return True
        ElseIf Not CType(value, Boolean) AndAlso String.Compare(CType(parameter, String), "No", False) = 0 Then
            Return True
        End If
        Return False
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' An unchecked button leaves the source value as it is.
        If Not CBool(value) Then Return Binding.DoNothing
        ' A checked button yields False for the "No" parameter and True for any other parameter.
        Return Not String.Compare(CType(parameter, String), "No") = 0
    End Function

End Class
Public Class DecimalToStringConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            If value IsNot Nothing Then
                Dim d As Decimal = CDec(value)
                ' Whole values print with no decimals, e.g. 12.00 gives "12" and 12.5 gives
                ' "12.50"; a whole value outside Int32 range throws in ToInt32 and falls through
                ' to return the input.
                If System.Convert.ToDouble(Decimal.Remainder(d, Decimal.One)) = 0.0 Then
                    Return System.Convert.ToInt32(d).ToString()
                Else
                    Return String.Format("{0:0.00}", d)
                End If
            End If
        Catch ex As Exception
        End Try

        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Try
            ' Text that is not a number fails CDec and is handed back as it came.
            Return CDec(value)
        Catch ex As Exception
            GoTo NormalReturn
        End Try

NormalReturn:
        Return value
    End Function
End Class
