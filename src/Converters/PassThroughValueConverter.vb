Imports System.Globalization

Namespace Converters

    ''' <summary>
    ''' A converter that hands the value on unchanged both ways: VendorMonitoringVisit declares three
    ''' converters among its resources that no binding of the view goes through.
    ''' </summary>
    Public MustInherit Class PassThroughValueConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return value
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return value
        End Function

    End Class

End Namespace
