''' <summary>
''' One entry of PushBindingManager.PushBindings: keeps Value equal to the named property of the
''' element (TargetProperty, e.g. the read-only ActualWidth), so a OneWayToSource binding on Value
''' pushes that property into the view model.
''' </summary>
Public Class PushBinding
    Inherits Freezable

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(PushBinding), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Private Shared ReadOnly TargetValueProperty As DependencyProperty = DependencyProperty.Register("TargetValue", GetType(Object), GetType(PushBinding), New PropertyMetadata(Nothing, AddressOf OnTargetValueChanged))

    ''' <summary>The name of the element's property whose value is pushed.</summary>
    Public Property TargetProperty As String

    Public Property Value As Object
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(value As Object)
            SetValue(ValueProperty, value)
        End Set
    End Property

    ''' <summary>Follows the element's property; each change is copied into Value.</summary>
    Public Sub SetupTargetBinding(targetObject As FrameworkElement)
        If targetObject Is Nothing OrElse String.IsNullOrEmpty(TargetProperty) Then Return
        BindingOperations.SetBinding(Me, TargetValueProperty, New Binding(TargetProperty) With {.Source = targetObject, .Mode = BindingMode.OneWay})
    End Sub

    Private Shared Sub OnTargetValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        d.SetCurrentValue(ValueProperty, e.NewValue)
    End Sub

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New PushBinding()
    End Function

End Class
