' One-way multi-binding converter that combines Boolean flags into a single Boolean. The rule is
' chosen by a group name in the fifth slot, and ConvertBack throws, so the binding must not write
' back.
Imports System.Windows.Data

Public Class BooleanAndMultiValueConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object,
                ByVal culture As System.Globalization.CultureInfo
               ) As Object Implements IMultiValueConverter.Convert

        ' Needs at least five values, with values(4) a string. For grpFormulaIssued the result is
        ' True if any of values(0) to values(3) is True.
        If CType(values(4), String) = "grpFormulaIssued" Then
            If Not (CType(values(0), Boolean) = False AndAlso
               CType(values(1), Boolean) = False AndAlso
               CType(values(2), Boolean) = False) OrElse
               CType(values(3), Boolean) = True Then
                Return True
            End If
        Else
            ' Other groups look only at values(1) and values(2). For example, (True, False, False,
            ' True, "x") gives False, while the same flags with grpFormulaIssued give True.
            If CType(values(1), Boolean) OrElse CType(values(2), Boolean) Then
                Return True
            End If
        End If
        Return False

    End Function

    Public Function ConvertBack(ByVal value As Object, _
                                ByVal targetTypes() As Type, _
                                ByVal parameter As Object, _
                                ByVal culture As System.Globalization.CultureInfo) As Object() _
                                Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
