Imports System.Globalization

Namespace Tormevo.Clinic.ViewModel.Converters

    ''' <summary>
    ''' True when the value equals the converter parameter (a string parameter is compared with the
    ''' value's text, ignoring case). Without a parameter, True when the value is True.
    ''' </summary>
    Public Class IsEquivalentValueConverter
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            If parameter Is Nothing Then Return Object.Equals(value, True)
            If TypeOf parameter Is String AndAlso value IsNot Nothing Then Return String.Equals(value.ToString(), CStr(parameter), StringComparison.OrdinalIgnoreCase)
            Return Object.Equals(value, parameter)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return System.Windows.Data.Binding.DoNothing
        End Function

    End Class

    ''' <summary>
    ''' True when the value is the very object given as the converter parameter.
    ''' </summary>
    Public Class ObjectReferenceValueConverter
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Return value Is parameter
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return System.Windows.Data.Binding.DoNothing
        End Function

    End Class

    ''' <summary>
    ''' The Segoe UI Symbol text of the comments button: the comment glyph, followed by a dot when
    ''' comments exist (the value is True).
    ''' </summary>
    Public Class SegoeSymbolTextConverter
        Implements System.Windows.Data.IValueConverter

        Private Const CommentGlyph As Char = ChrW(&HE134)
        Private Const ExistsMark As Char = ChrW(&H2022)

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            If Object.Equals(value, True) Then Return CommentGlyph & ExistsMark
            Return CStr(CommentGlyph)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return System.Windows.Data.Binding.DoNothing
        End Function

    End Class

End Namespace
