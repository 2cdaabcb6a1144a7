Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Visibility of a vendor section from (application id, may-edit permission): shown when there is
''' an application and the user may edit vendors, collapsed otherwise.
''' </summary>
Public Class PermissionConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim hasApplication As Boolean = values.Length > 0 AndAlso values(0) IsNot Nothing AndAlso values(0) IsNot DependencyProperty.UnsetValue
        Dim mayEdit As Boolean = values.Length > 1 AndAlso TypeOf values(1) Is Boolean AndAlso CBool(values(1))
        Return If(hasApplication AndAlso mayEdit, Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
