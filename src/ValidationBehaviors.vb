Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' This class defines behaviors required for validation and interaction with the Smart Client Framework 
''' which otherwise would be not addressable in the pure MVVM way.
''' </summary>
''' <remarks>
''' IsValidating is used as bindable ViewModel property to influence the IsValid property in order 
''' to properly enable/disable save-related controls.
''' 
''' EventOnHasErrors is a work around, see more detail in its value-changed handler.
''' 
''' Both properties can be used with all Validation-aware vendor controls.
''' 
''' </remarks>
Public NotInheritable Class ValidationBehaviors
    ''' <summary>
    ''' The handler runs only when the value actually changes. Setting the same Boolean again
    ''' raises nothing, while both False-to-True and True-to-False raise the event.
    ''' </summary>
    Public Shared ReadOnly EventOnHasErrorsProperty As DependencyProperty = DependencyProperty.RegisterAttached("EventOnHasErrors", GetType(Boolean), GetType(ValidationBehaviors), New UIPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnEventOnHasErrorsChanged)))

    Public Shared Sub OnEventOnHasErrorsChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        'We need to raise the Validation.ErrorEvent in order to bubble up the ErrorEvent for catching and handling
        'in the View's ValidationRoutedEventHandler (which then in turn updates the ViewModel's IsValid property).

        'typecheck
        Dim fe As FrameworkElement = TryCast(sender, FrameworkElement)
        If fe Is Nothing Then
            Return
        End If

        'raise
        Dim re As New RoutedEventArgs(Validation.ErrorEvent)
        ' The args are plain RoutedEventArgs, not ValidationErrorEventArgs, so handlers of
        ' this bubbling event cannot read an error or add/remove action from them.
        fe.RaiseEvent(re)
    End Sub

    Public Shared Function GetEventOnHasErrors(ByVal element As DependencyObject) As Boolean
        Return CBool(element.GetValue(EventOnHasErrorsProperty))
    End Function

    Public Shared Sub SetEventOnHasErrors(ByVal element As DependencyObject, ByVal value As Boolean)
        element.SetValue(EventOnHasErrorsProperty, value)
    End Sub

    ''' <summary>
    ''' There is no change callback. This property only stores a bindable flag, and nothing in
    ''' this class reacts to its value.
    ''' </summary>
    Public Shared ReadOnly IsValidatingProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsValidating", GetType(Boolean), GetType(ValidationBehaviors), New UIPropertyMetadata(False))

    Public Shared Function GetIsValidating(ByVal element As DependencyObject) As Boolean
        Return CBool(element.GetValue(IsValidatingProperty))
    End Function

    Public Shared Sub SetIsValidating(ByVal element As DependencyObject, ByVal value As Boolean)
        element.SetValue(IsValidatingProperty, value)
    End Sub
End Class
