' Classifies a validation message by the marker text it contains. It returns "Erratum", "Warning",
' "Informational" or "None" for use as a message kind in bindings, and only the forward direction
' is supported.
Imports System.Globalization
Imports System.Windows.Data

Public Class ConvertValidationMessageToMessageType
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		' CStr of Nothing gives Nothing, which becomes empty text and so falls through to "None".
		Dim valueAsString = If(CStr(value), String.Empty)
		' Markers are tested in this order, so a message holding both the erratum and the warning
		' markers reports "Erratum".
		If valueAsString.Contains("MessageType:Erratum") Then
			Return "Erratum"
		ElseIf valueAsString.Contains("MessageType:Warning") Then
			Return "Warning"
		ElseIf valueAsString.Contains("MessageType:Informational") Then
			Return "Informational"
		Else
			Return "None"
		End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException
    End Function
End Class
