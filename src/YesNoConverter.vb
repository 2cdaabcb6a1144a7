Imports System.Globalization
Imports System.Windows.Data

'''<summary>
'''  Converts the value of a <see cref="System.Boolean">Boolean</see>
'''  property which can be bound to a radio button's IsChecked property,
'''  using a converter parameter of "Yes" or "No" that represents the radio button's content.
'''</summary>
Public Class YesNoConverter
    Implements IValueConverter

#Region "IValueConverter members"

    ''' <summary>
    ''' Checks the radio button whose parameter matches the value: True with "Yes", False with "No".
    ''' A null value passes CBool as False, so it checks the "No" button.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The compare is case-sensitive, so a parameter of "yes" or "NO" never matches.
        If CBool(value) AndAlso String.Compare(CStr(parameter), "Yes", False) = 0 Then
            Return True
        ElseIf Not CBool(value) AndAlso String.Compare(CStr(parameter), "No", False) = 0 Then
            Return True
        Else
            ' Any other parameter, including a null one, leaves the button unchecked.
            Return False
        End If
    End Function
    ''' <summary>
    ''' Converts a value.
    ''' </summary>
    ''' <param name="value">The value that is produced by the binding target.</param>
    ''' <param name="targetType">The type to convert to.</param>
    ''' <param name="parameter">The converter parameter to use.</param>
    ''' <param name="culture">The culture to use in the converter.</param>
    ''' <returns>
    ''' A converted value.
    ''' </returns>
    Public Function ConvertBack _
        (ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' An unchecked button leaves the source value as it is.
        If Not CBool(value) Then Return Binding.DoNothing
        ' Return based on the radio button's parameter:
        Return String.Compare(CStr(parameter), "No") <> 0
    End Function
#End Region
End Class
