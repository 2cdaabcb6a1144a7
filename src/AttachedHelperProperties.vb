' Registers four attached dependency properties with no change callbacks, so each one only stores
' a value on whatever DependencyObject it is set on, for bindings, styles or triggers to read.
' Each has a shared registration field and a Get/Set pair, which XAML uses to read and write the
' value on an element.
Imports System.Windows
Public NotInheritable Class AttachedHelperProperties

    ''' <summary>
    ''' An element with no value set reports Visibility.Collapsed, so anything bound to this stays
    ''' hidden until a value is assigned.
    ''' </summary>
    Public Shared ReadOnly VisibilityProperty As DependencyProperty = DependencyProperty.RegisterAttached("Visibility", GetType(Visibility), _
        GetType(AttachedHelperProperties), New UIPropertyMetadata(Visibility.Collapsed))

    Public Shared Function GetVisibility(element As DependencyObject) As Visibility
        Return CType(element.GetValue(VisibilityProperty), Visibility)
    End Function

    Public Shared Sub SetVisibility(element As DependencyObject, value As Visibility)
        element.SetValue(VisibilityProperty, value)
    End Sub

    ''' <summary>
    ''' The default is False, and the three Boolean properties store their values separately, so
    ''' setting one does not change the others.
    ''' </summary>
    Public Shared ReadOnly IsEnabledProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsEnabled", GetType(Boolean), _
        GetType(AttachedHelperProperties), New UIPropertyMetadata(False))

    Public Shared Function GetIsEnabled(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(IsEnabledProperty))
    End Function

    Public Shared Sub SetIsEnabled(element As DependencyObject, value As Boolean)
        element.SetValue(IsEnabledProperty, value)
    End Sub

    Public Shared ReadOnly IsEnabled1Property As DependencyProperty = DependencyProperty.RegisterAttached("IsEnabled1", _
        GetType(Boolean), GetType( _
        AttachedHelperProperties), New UIPropertyMetadata(False))

    Public Shared Function GetIsEnabled1(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(IsEnabled1Property))
    End Function

    Public Shared Sub SetIsEnabled1(element As DependencyObject, value As Boolean)
        element.SetValue(IsEnabled1Property, value)
    End Sub

    Public Shared ReadOnly IsEnabled2Property As DependencyProperty = DependencyProperty.RegisterAttached("IsEnabled2", _
        GetType(Boolean), GetType(Tormevo.Clinic.View.AttachedHelperProperties), New UIPropertyMetadata(False))

    ''' <summary>
    ''' GetValue returns the registered default False when nothing was set, so CBool never receives
    ''' Nothing here.
    ''' </summary>
    Public Shared Function GetIsEnabled2(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(IsEnabled2Property))
    End Function

    Public Shared Sub SetIsEnabled2(element As DependencyObject, value As Boolean)
        element.SetValue(IsEnabled2Property, value)
    End Sub

End Class
