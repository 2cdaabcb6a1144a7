Imports System.Globalization
Imports System.Windows.Data

' Converters that views name by a theme key (Themes/Theme.xaml) and that no other class of the
' view does the work of.

''' <summary>
''' Enables a vendor form's fields unless its permissions are read-only.
''' </summary>
Public Class ReadOnlyToEnabledMultiConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' The first value is the read-only permission: the fields stay enabled unless it is True.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        If values Is Nothing OrElse values.Length = 0 OrElse Not TypeOf values(0) Is Boolean Then Return True
        Return Not CBool(values(0))
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class

''' <summary>
''' Shows the wait cursor while the bound data context is not there yet.
''' </summary>
Public Class DataContextToCursorConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return If(value Is Nothing, Cursors.Wait, Nothing)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class

''' <summary>
''' Passes a Boolean flag to and from RadioButton.IsChecked (Nothing reads as False).
''' </summary>
Public Class BooleanToCheckedConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value IsNot Nothing AndAlso CBool(value)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value IsNot Nothing AndAlso CBool(value)
    End Function
End Class

''' <summary>
''' Background for a monitoring task cell, by the task's status.
''' </summary>
Public Class TaskStatusToBrushConverter
    Implements IValueConverter

    ''' <summary>
    ''' Completed tasks show green, overdue ones pink, open or started ones yellow; any other status
    ''' leaves the row uncoloured.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim status As String = If(TryCast(value, String), "").Replace(" ", "").ToLowerInvariant()
        Select Case status
            Case "complete", "completed", "closed"
                Return Brushes.LightGreen
            Case "overdue", "late"
                Return Brushes.LightPink
            Case "open", "inprogress", "started"
                Return Brushes.LightYellow
            Case Else
                Return Brushes.Transparent
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
