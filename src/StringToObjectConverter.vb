Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Passes a value to a text field as text and gives the text back as a value, an empty text
''' giving Nothing.
''' </summary>
Public Class StringToObjectConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return If(value Is Nothing, String.Empty, System.Convert.ToString(value, culture))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim text As String = TryCast(value, String)
        Return If(String.IsNullOrEmpty(text), Nothing, text)
    End Function
End Class
