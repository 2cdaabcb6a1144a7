Imports System.Globalization

Namespace Converters

    ''' <summary>
    ''' Declared among VendorMonitoringVisit's resources; no binding of the view goes through it,
    ''' so it hands the value on unchanged both ways.
    ''' </summary>
    Public Class BypassingReasonSelectionConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return value
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return value
        End Function

    End Class

End Namespace
