Imports System.Globalization
Imports System.Windows.Data
Imports Tormevo.ProxyService

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>An entry of a reference table as pick lists show it.</summary>
    Public Class RefTableValue

        Public Property RefTableValueStoredCode As String
        Public Property RefTableValueDescription As String

    End Class

    ''' <summary>
    ''' Turns the entries of a reference table into pick-list entries (RefTableValueStoredCode,
    ''' RefTableValueDescription), or a stored code into its description in the table named by the
    ''' parameter; back, a description into its code.
    ''' </summary>
    Public Class RefTableCodeToDescriptionConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim entries As IEnumerable(Of ReferenceItem) = TryCast(value, IEnumerable(Of ReferenceItem))
            If entries IsNot Nothing Then
                Return entries.Select(Function(i) New RefTableValue With {.RefTableValueStoredCode = i.Code, .RefTableValueDescription = i.Description}).ToList()
            End If
            If value Is Nothing Then Return Nothing
            Return ReferenceTables.DescriptionOf(CStr(parameter), value.ToString())
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            If value Is Nothing Then Return Nothing
            Return ReferenceTables.CodeOf(CStr(parameter), value.ToString())
        End Function

    End Class

    ''' <summary>
    ''' Turns a description into its stored code in the reference table named by the parameter; back,
    ''' a code into its description.
    ''' </summary>
    Public Class RefTableDescriptionToCodeConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If value Is Nothing Then Return Nothing
            Return ReferenceTables.CodeOf(CStr(parameter), value.ToString())
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            If value Is Nothing Then Return Nothing
            Return ReferenceTables.DescriptionOf(CStr(parameter), value.ToString())
        End Function

    End Class

    ''' <summary>
    ''' Shows the description of a stored code, in the reference table named by the parameter or,
    ''' without one, in the audit reasons (AuditReason).
    ''' </summary>
    Public Class RefTableDescByStoredCodeConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If value Is Nothing Then Return Nothing
            Return ReferenceTables.DescriptionOf(If(CStr(parameter), "AuditReason"), value.ToString())
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function

    End Class

End Namespace
