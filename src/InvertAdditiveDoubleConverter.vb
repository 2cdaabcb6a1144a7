' WPF binding converter that adds an optional numeric offset to a Double and negates the sum;
' ConvertBack only negates, ignoring the offset.
Imports System.Globalization
Imports System.Windows.Data
Public Class InvertAdditiveDoubleConverter
  Implements IValueConverter

  Private Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Dim result As Double = DirectCast(value, Double)
    Dim param As Double =  CType(parameter, Double)
    Try
      If param <> 0 Then
        result = result + param
      End If
    Catch ex As Exception
    End Try
    ' Negation runs whether or not an offset was added: value 5 with parameter 2 yields -7, and
    ' with parameter 0 yields -5.
    result = result * -1
    Return result
  End Function

  Private Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Dim result As  Double = DirectCast(value, Double)
    result = result * -1
    Return result
  End Function
End Class
