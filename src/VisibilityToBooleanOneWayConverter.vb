' Converts a Boolean to Visibility, where true collapses the element and false shows it. It
' converts Visibility back to a Boolean that is true whenever the element is not visible.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

<ValueConversion(GetType(Visibility), GetType(Boolean))>
Public Class VisibilityToBooleanOneWayConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The source must convert with CBool; true gives Collapsed rather than Hidden, which frees
        ' the element's layout space.
        Return If(CBool(value), Visibility.Collapsed, Visibility.Visible)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim visibilityValue As Visibility = CType(value, Visibility)
        Select Case visibilityValue
            Case Visibility.Visible
                Return False
            Case Visibility.Hidden, Visibility.Collapsed
                Return True
        End Select
        ' Undefined Visibility values read back as false, just like Visible.
        Return False
    End Function
End Class
