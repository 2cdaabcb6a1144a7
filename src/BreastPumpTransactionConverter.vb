' Turns a transaction kind into display text for WPF bindings. The raw value "Issue_Debit" shows
' as "Issued", any other value passes through unchanged, and Nothing shows as empty text.
Imports System.Globalization
Imports System.Windows.Data

Public Class BreastPumpTransactionConverter
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
		If Not IsNothing(value) Then
			If value.ToString = "Issue_Debit" Then
				Return "Issued"
			Else
				Return value
			End If
		Else
			Return String.Empty
		End If
	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

		' Hands the value back untouched, so "Issued" is not mapped back to "Issue_Debit".
		Return value
	End Function

End Class
