Imports System.Globalization

Namespace Tormevo.Framework.Converters

    ''' <summary>
    ''' Gives the position (from 1) of an item container in its list, for numbering rows;
    ''' a value that is no item container gives Nothing.
    ''' </summary>
    Public Class IndexConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim container As DependencyObject = TryCast(value, DependencyObject)
            If container Is Nothing Then Return Nothing
            Dim owner As ItemsControl = ItemsControl.ItemsControlFromItemContainer(container)
            If owner Is Nothing Then Return Nothing
            Return owner.ItemContainerGenerator.IndexFromContainer(container) + 1
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function

    End Class

End Namespace
