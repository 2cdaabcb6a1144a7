' Maps a Boolean to Visibility in reverse, so true hides an element and false shows it. It also
' maps Visibility back to the matching Boolean for two-way bindings.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class InverseBooleanToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' True gives Collapsed, so the element also gives up its layout space; false gives
        ' Visible.
        Return If(CBool(value), Visibility.Collapsed, Visibility.Visible)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim visibilityValue As Visibility = CType(value, Visibility)
        Select Case visibilityValue
            Case Visibility.Visible
                Return False
            ' Hidden and Collapsed both read back as true, so the difference between them is lost.
            Case Visibility.Hidden, Visibility.Collapsed
                Return True
        End Select
        ' Reached only when an integer outside the three defined members is cast to Visibility.
        Return Nothing
    End Function
End Class
