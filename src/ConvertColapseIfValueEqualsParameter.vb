' Binding converter that yields True when the bound value differs from the converter parameter and
' False when they match, the inverse of ConvertToTrueIfValueEqualsParameter.
Imports System.Globalization
Imports System.Windows.Data

Public Class ConvertColapseIfValueEqualsParameter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
	    ' Object.Equals is True when both are Nothing and otherwise uses the value's own Equals,
	    ' so Integer 1 and the text "1" count as different.
	    Return Not Object.Equals(value, parameter)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
	    Return New NotImplementedException
    End Function

End Class
