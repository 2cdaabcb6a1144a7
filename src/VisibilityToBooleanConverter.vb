' Converts Visibility to a Boolean that is true when the element is hidden or collapsed. It
' converts a Boolean back to Collapsed or Visible.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

<ValueConversion(GetType(Visibility), GetType(Boolean))>
Public Class VisibilityToBooleanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim visibilityValue As Visibility = CType(value, Visibility)
        Select Case visibilityValue
            Case Visibility.Visible
                Return False
            Case Visibility.Hidden, Visibility.Collapsed
                Return True
        End Select
        ' Undefined Visibility values fall back to false, the same result as Visible.
        Return False
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' True always maps to Collapsed rather than Hidden, so a Hidden source that converted to
        ' true comes back as Collapsed.
        Return If(CBool(value), Visibility.Collapsed, Visibility.Visible)
    End Function
End Class
