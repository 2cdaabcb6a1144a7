Imports System.Globalization

Namespace Tormevo.Framework.Converters

    ''' <summary>
    ''' Gives the 1-based position of an item container (a row of a grid or list) in its items
    ''' control, for row numbers.
    ''' </summary>
    Public Class IndexConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim container As DependencyObject = TryCast(value, DependencyObject)
            If container Is Nothing Then Return Nothing
            Dim owner As ItemsControl = ItemsControl.ItemsControlFromItemContainer(container)
            If owner Is Nothing Then Return Nothing
            Return (owner.ItemContainerGenerator.IndexFromContainer(container) + 1).ToString(culture)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

    End Class

End Namespace
