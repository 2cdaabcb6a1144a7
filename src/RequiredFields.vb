' Attached properties mark elements as required and hold tab-stop flags for required-field
' handling. Whenever IsRequired changes, the element raises the bubbling RequiredChangedEvent so
' that listening ancestors are notified. It raises the event again on Loaded, because an element
' not yet in the tree has no ancestors for the bubble to reach. RequireAllTabStopsWithin inherits
' down the element tree and copies its value into IsRequired on each descendant whose IsRequired
' is not data-bound. The RemoveTabStop family has no change callbacks, so setting those properties
' only stores the flags.
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media.Animation
Imports System.Windows
Imports Tormevo.Constants.ResourceKeys.ModelIds

Public Class RequiredFields
    'Remove TabStop
    Public Shared ReadOnly RemoveTabStopProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("RemoveTabStop", _
        GetType(Boolean), GetType(RequiredFields), _
        New UIPropertyMetadata(False))
    Public Shared Function GetRemoveTabStop(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(RemoveTabStopProperty))
    End Function
    Public Shared Sub SetRemoveTabStop(element As DependencyObject, value As Boolean)
        element.SetValue(RemoveTabStopProperty, value)
    End Sub

    'Remove TabStopFromValidation
    Public Shared ReadOnly RemoveTabStopFromValidationProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("RemoveTabStopFromValidation", _
        GetType(Boolean), GetType(RequiredFields), _
        New UIPropertyMetadata(False))
    Public Shared Function GetRemoveTabStopFromValidation(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(RemoveTabStopFromValidationProperty))
    End Function
    Public Shared Sub SetRemoveTabStopFromValidation(element As DependencyObject, value As Boolean)
        element.SetValue(RemoveTabStopFromValidationProperty, value)
    End Sub

    'Remove TabStopFromRequired
    Public Shared ReadOnly RemoveTabStopFromRequiredProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("RemoveTabStopFromRequired", _
        GetType(Boolean), GetType(RequiredFields), _
        New UIPropertyMetadata(False))
    Public Shared Function GetRemoveTabStopFromRequired(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(RemoveTabStopFromRequiredProperty))
    End Function
    Public Shared Sub SetRemoveTabStopFromRequired(element As DependencyObject, value As Boolean)
        element.SetValue(RemoveTabStopFromRequiredProperty, value)
    End Sub

    ''' <summary>
    ''' The Inherits option passes this value to all descendants in the element tree, except those
    ''' that set their own value.
    ''' </summary>
    Public Shared ReadOnly RemoveAllStopsFromRequiredProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("RemoveAllStopsFromRequired", _
        GetType(Boolean), GetType(RequiredFields), _
        New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.Inherits))
    Public Shared Function GetRemoveAllStopsFromRequired(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(RemoveAllStopsFromRequiredProperty))
    End Function
    Public Shared Sub SetRemoveAllStopsFromRequired(element As DependencyObject, value As Boolean)
        element.SetValue(RemoveAllStopsFromRequiredProperty, value)
    End Sub

    'IsRequired - Determines if the tab stop is validated for a value 
    Public Shared ReadOnly IsRequiredProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("IsRequired", _
        GetType(Boolean), GetType(RequiredFields), _
        New UIPropertyMetadata(False, AddressOf OnIsRequiredChanged))
    ''' <summary>
    ''' Only FrameworkElements are handled, since the Loaded event used below is defined on
    ''' FrameworkElement.
    ''' </summary>
    Private Shared Sub OnIsRequiredChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        'Check if the sender is a targeted FrameworkElement
        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)

        If element Is Nothing Then
            Return
        End If

        ' On True the event is raised now and again on each Loaded. This covers elements that get
        ' the value before they join the tree and so have no ancestors for the bubble to reach
        ' yet.
        If CBool(e.NewValue) Then
            element.RaiseEvent(New RoutedEventArgs(RequiredFieldsElement.RequiredChangedEvent))
            AddHandler element.Loaded, New RoutedEventHandler(AddressOf OnIsRequiredElementLoaded)
            Return
        End If

        ' A new delegate to the same shared method compares equal to the one added on True, so
        ' this call detaches it. The event is still raised so that listeners see the change to
        ' False.
        RemoveHandler element.Loaded, New RoutedEventHandler(AddressOf OnIsRequiredElementLoaded)
        element.RaiseEvent(New RoutedEventArgs(RequiredFieldsElement.RequiredChangedEvent))
    End Sub
    ''' <summary>
    ''' The event is raised from the element itself so the bubble starts at the required field. This
    ''' handler runs on every Loaded, including later reloads of the same element.
    ''' </summary>
    Private Shared Sub OnIsRequiredElementLoaded(sender As Object, e As RoutedEventArgs)
        If Not TypeOf sender Is UIElement Then Return
        DirectCast(sender, UIElement).RaiseEvent(New RoutedEventArgs(RequiredFieldsElement.RequiredChangedEvent))
    End Sub
    Public Shared Function GetIsRequired(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(IsRequiredProperty))
    End Function
    Public Shared Sub SetIsRequired(element As DependencyObject, value As Boolean)
        element.SetValue(IsRequiredProperty, value)
    End Sub

    'RequireAllTabStopsWithin - Determines whether all tabstops must be validated with in
    Public Shared ReadOnly RequireAllTabStopsWithinProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("RequireAllTabStopsWithin", _
        GetType(Boolean), GetType(RequiredFields), _
        New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.Inherits, _
        New PropertyChangedCallback(AddressOf OnRequireAllTabStopsWithinChanged)))
    ''' <summary>
    ''' Because the property inherits, this callback runs on every descendant whose inherited value
    ''' changes. Example: setting True on a panel sets IsRequired to True on each FrameworkElement
    ''' below it. Elements whose IsRequired is bound keep their binding instead of having it
    ''' replaced by a local value.
    ''' </summary>
    Public Shared Sub OnRequireAllTabStopsWithinChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        'Return if a value is being removed or the sender is not a FrameworkElement
        If e.NewValue Is Nothing OrElse Not TypeOf sender Is FrameworkElement Then
            Return
        End If

        Dim element As FrameworkElement = DirectCast(sender, FrameworkElement)

        'Set IsRequired to the new value if it is not DataBound
        If Not BindingOperations.IsDataBound(element, IsRequiredProperty) Then
            sender.SetValue(IsRequiredProperty, e.NewValue)
        End If
    End Sub

    Public Shared Function GetRequireAllTabStopsWithin(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(RequireAllTabStopsWithinProperty))
    End Function

    Public Shared Sub SetRequireAllTabStopsWithin(element As DependencyObject, value As Boolean)
        element.SetValue(RequireAllTabStopsWithinProperty, value)
    End Sub
End Class
