' Four WPF value converters that turn a Boolean, or a number matched against an enum member, into
' display text or a Visibility. Only the first has a working ConvertBack; the others return
' Nothing from it.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System

Public Class BoolToNewNothingConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' A Nothing source shows as an empty string. CBool(Nothing) would give False and the same
        ' result anyway.
        If value Is Nothing Then
            Return ""
        End If
        ' CBool also accepts strings such as "True", and numbers, where any nonzero value counts
        ' as true.
        Return If(CBool(value), "New", "")
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Only the exact, case-sensitive text "New" gives True. "new", "" and Nothing all give
        ' False, so False round-trips.
        Return String.Compare(CStr(value), "New") = 0
    End Function

End Class

Public Class TelehealthDataTypeToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim tpType As Global.Tormevo.Model.TelehealthDataType
        Dim typeString As String = CStr(parameter)
        ' The parameter holds an enum member name or a numeric string, parsed case-sensitively. An
        ' unknown name leaves the element Hidden.
        If [Enum].TryParse(Of Global.Tormevo.Model.TelehealthDataType)(typeString, tpType) Then
            ' The value goes through a string to an integer, so 2 and "2" both match a member
            ' whose underlying value is 2. Non-numeric text throws InvalidCastException.
            If CInt(CStr(value)) = CType(tpType, Integer) Then
                Return Visibility.Visible
            End If
        End If
        Return Visibility.Hidden
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

Public Class BooleanToTransactionTypeConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim transactionTypeString As String = String.Empty
        ' CBool(Nothing) is False, so a missing value shows "Cancellation".
        If CBool(value) Then
            transactionTypeString = "Purchase"
        Else
            transactionTypeString = "Cancellation"
        End If
        Return transactionTypeString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

Public Class BooleanToYesNoNothingConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Unlike BoolToNewNothingConverter, a Nothing source yields Nothing rather than showing
        ' "No".
        If value Is Nothing Then
            Return Nothing
        End If
        Return If(CBool(value), "Yes", "No")
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class
