' Maps a nullable Boolean to one of three choices named by the converter parameter, "Yes", "No" or
' "Unknown", and back. Convert reports whether the value matches the named choice, and ConvertBack
' turns a choice into True, False or Nothing.
Imports System.Globalization
Imports System.Windows.Data
Imports Tormevo.Clinic.ViewModel

Public Class BoolToYesNoUnknownConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As System.Type, _
                            ByVal parameter As Object, _
                            ByVal culture As System.Globalization.CultureInfo) _
                        As Object Implements IValueConverter.Convert

        ' Nothing is the unknown state, so only the "Unknown" parameter matches it.
        If value Is Nothing AndAlso String.Compare(CStr(parameter), "Unknown") = 0 Then Return True
        If value IsNot Nothing AndAlso CBool(value) AndAlso String.Compare(CStr(parameter), "Yes") = 0 Then Return True
        If value IsNot Nothing AndAlso Not CBool(value) AndAlso String.Compare(CStr(parameter), "No") = 0 Then Return True

        ' A mismatched or unrecognised parameter gives False.
        Return False
    End Function

    Public Function ConvertBack(ByVal value As Object, _
                                ByVal targetType As System.Type, _
                                ByVal parameter As Object, _
                                ByVal culture As System.Globalization.CultureInfo) _
                            As Object Implements IValueConverter.ConvertBack


        'no null values coming back from the radio buttons (not including 'back' button functionality) - convert to false instead
        If (String.Compare(CStr(parameter), "Unknown")) = 0 AndAlso value Is Nothing Then Return Nothing
        If (String.Compare(CStr(parameter), "No")) = 0 AndAlso Not CBool(value) Then Return False
        If (String.Compare(CStr(parameter), "Yes")) = 0 AndAlso CBool(value) Then Return True
        ' "Unknown" yields Nothing and "No" yields False whatever the incoming value is.
        If (String.Compare(CStr(parameter), "Unknown")) = 0 Then Return Nothing
        If (String.Compare(CStr(parameter), "No")) = 0 Then Return False

        ' Reached for "Yes" with a false value or any other parameter, e.g. False with "Yes"
        ' passes back False.
        Return value

    End Function
End Class
