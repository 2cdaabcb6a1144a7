' Turns a byte array from the binding source into a WPF BitmapImage read from an in-memory stream.
' Any other value yields Nothing, and ConvertBack throws, so bindings using it must be one-way.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media.Imaging
Imports System.IO
Imports System.Text

Public Class ByteArrayToImageConverter
    Implements IValueConverter


    Private Function Convert(ByVal value As Object, ByVal targetType As Type,
         ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

        If value IsNot Nothing AndAlso TypeOf value Is Byte() Then
            Dim data = TryCast(value, Byte())
            Dim image = New BitmapImage()

            ' StreamSource only takes effect when it is set between BeginInit and EndInit.
            image.BeginInit()
            image.StreamSource = New MemoryStream(data)
            image.EndInit()

            Return image
        End If
        Return Nothing
    End Function

    Private Function ConvertBack(ByVal value As Object, ByVal targetType As Type,
         ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
