' Binding converter that yields True only when Object.Equals finds the bound value and the
' converter parameter equal, and both being Nothing counts as equal. A text parameter never
' matches a boxed number.
Imports System.Globalization
Imports System.Windows.Data

Public Class ConvertToTrueIfValueEqualsParameter
	Implements IValueConverter

	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		Return Object.Equals(value, parameter)
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Return New NotImplementedException
	End Function
End Class
