Imports System.Globalization
Imports System.Windows.Data
Imports System.Collections

Public Class MultiConvertToTrueIfCollectionContains
	Implements IMultiValueConverter

	Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
		' The first object in the list should be the collection
		' The Second object is the value to look for in the collection.
		If values.Count() < 2 Then
			Return False
		End If
		' Parameter must convert to Boolean; it is returned only when the first value is not an
		' IList or is empty.
		Dim defaultReturnValue = CBool(parameter)

		Dim l = TryCast(values(0), IList)
		If l Is Nothing Then
			Return defaultReturnValue
		End If
		If l.Count = 0 Then Return defaultReturnValue
		' Every value after the first is tested; any one found gives True.
		For i = 1 To values.Count() - 1
			If l.Contains(values(i)) Then
				Return True
			End If
		Next
		Return False
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
		Return {New NotImplementedException()}
	End Function
End Class
