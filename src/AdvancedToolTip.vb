' Attached properties that replace a FrameworkElement's standard tooltip with a callout drawn in
' the shell page's adorner layer. Setting Text stores the string as the element's ToolTip and
' wires focus and tooltip-opening handlers. Those handlers cancel the built-in popup and call
' OpenToolTip. OpenToolTip builds a ToolTipContent from Text and the element's first validation
' error, then adds it to the page as a ToolTipBase adorner. Focus alone opens the callout only
' when the element has a validation error or the user setting for keyboard-focus tooltips is on.
' DisplayDuration is copied into ToolTipService.InitialShowDelay and also becomes the adorner's
' display time.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports Tormevo.Clinic.Model.Enums
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.View.AttachedBehaviors.Extentions
Imports System.ComponentModel
Public Class AdvancedToolTip

    ''' <summary>
    ''' Text's change callback is what attaches or detaches all of the behaviour, so an element that
    ''' never gets Text set never gets the custom callout.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.RegisterAttached("Text", GetType(String), GetType(AdvancedToolTip), New UIPropertyMetadata(Nothing, AddressOf AdvancedToolTip.OnTextChanged))

    ''' <summary>
    ''' Delay defaults to 3; within this class only GetDelay and SetDelay read or write it.
    ''' </summary>
    Public Shared ReadOnly DelayProperty As DependencyProperty = DependencyProperty.RegisterAttached("Delay", GetType(Integer), GetType(AdvancedToolTip), New UIPropertyMetadata(3))

    ''' <summary>
    ''' DisplayDuration defaults to 5; WPF does not raise the change callback for a default value,
    ''' so InitialShowDelay is only copied once a value is actually set.
    ''' </summary>
    Public Shared ReadOnly DisplayDurationProperty As DependencyProperty = DependencyProperty.RegisterAttached("DisplayDuration", GetType(Integer), GetType(AdvancedToolTip), New UIPropertyMetadata(5, AddressOf AdvancedToolTip.OnDisplayDurationChanged))

    Public Shared Sub OnTextChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim target As FrameworkElement = TryCast(sender, FrameworkElement)

        If target Is Nothing Then
            Return
        End If

        ' Handlers are removed before any are added, so changing Text from one string to another
        ' leaves one subscription per event instead of stacking duplicates; removing a handler
        ' that was never added does nothing.
        RemoveHandler target.Loaded, AddressOf AdvancedToolTip.OnToolTipLoaded
        RemoveHandler target.IsKeyboardFocusWithinChanged, AddressOf AdvancedToolTip.OnToolTipOpeningFromFocus
        RemoveHandler target.ToolTipOpening, AddressOf AdvancedToolTip.OnToolTipOpening

        ' A Nothing value clears the ToolTip and leaves the element with no handlers, which
        ' switches the behaviour off.
        If e.NewValue Is Nothing Then
            target.ToolTip = Nothing
        Else
            target.ToolTip = TryCast(e.NewValue, String)

            AddHandler target.Loaded, AddressOf AdvancedToolTip.OnToolTipLoaded
            AddHandler target.IsKeyboardFocusWithinChanged, AddressOf AdvancedToolTip.OnToolTipOpeningFromFocus
            AddHandler target.ToolTipOpening, AddressOf AdvancedToolTip.OnToolTipOpening
        End If
    End Sub

    Public Shared Sub OnToolTipLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim target As FrameworkElement = TryCast(sender, FrameworkElement)
        If target Is Nothing Then Return

    End Sub

    Public Shared Sub OnToolTipOpeningFromFocus(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        ' This event fires both when focus enters and when it leaves; only entering (NewValue
        ' True) goes on to open the callout.
        If Not CType(e.NewValue, Boolean) Then
            Return
        End If

        Dim target As FrameworkElement = TryCast(sender, FrameworkElement)

        If target Is Nothing Then
            Return
        End If
        ' An element with a validation error opens its callout on focus whatever the user setting
        ' says; without an error, the setting decides.
        If CType(target.GetValue(Validation.HasErrorProperty), Boolean) = False Then
            If UserSettings.Instance.DisplayToolTipOnKeyboardFocus = False Then
                Return
            End If
        End If

        AdvancedToolTip.OpenToolTip(target, 0)
    End Sub

    Public Shared Sub OnToolTipOpeningFromToolTip(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True

        Dim target As FrameworkElement = TryCast(sender, FrameworkElement)

        If target Is Nothing Then
            Return
        End If

        ' Unlike the other openers, this one passes the element's DisplayDuration to OpenToolTip
        ' instead of 0.
        AdvancedToolTip.OpenToolTip(target, CType(target.GetValue(AdvancedToolTip.DisplayDurationProperty), Integer))
    End Sub
    Public Shared Sub OnToolTipOpening(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Marking ToolTipOpening handled stops WPF from showing the built-in tooltip, so only the
        ' adorner callout appears.
        e.Handled = True

        Dim target As FrameworkElement = TryCast(sender, FrameworkElement)

        If target Is Nothing Then
            Return
        End If

        AdvancedToolTip.OpenToolTip(target, 0)
    End Sub
    Public Shared Sub OpenToolTip(ByVal Element As FrameworkElement, ByVal DisplayDuration As Integer)

        Tormevo.Clinic.View.AttachedBehaviors.Extentions.AttachedBehaviorExtentionMethods.RemoveAdornerFromElementThatCastsTo(Of ToolTipBase)(ShellPage.CurrentPage)

        Dim c As New CalloutContentControl()

        Dim p As New ToolTipContent
        p.Text = CType(Element.GetValue(AdvancedToolTip.TextProperty), String)
        'pop ups now display validation text 
        If CType(Element.GetValue(System.Windows.Controls.Validation.HasErrorProperty), Boolean) Then
            ' Only the first entry of Errors is shown; HasError being True means the collection
            ' has at least one entry.
            Dim myValidationError As ValidationError = CType(Element.GetValue(System.Windows.Controls.Validation.ErrorsProperty), System.Collections.ObjectModel.ReadOnlyObservableCollection(Of System.Windows.Controls.ValidationError))(0)
            Dim msg As String = myValidationError.ErrorContent.ToString().Trim()
            'Here I am adding logic to filter whether the message is for Error,Warning or Informational,
            'Remove the carraige return and append the message string with the type defining string.
            msg = msg.Replace(vbCrLf & "MessageType:Erratum", "")
            ' The error text can end with a CRLF plus a type marker. For example, "Required" &
            ' vbCrLf & "MessageType:Warning" becomes ValidationText "Required" with MessageType
            ' "Warning". An Erratum marker is only stripped and sets no MessageType. If both
            ' Warning and Informational markers appear, Informational wins because it is checked
            ' last. A marker without the CRLF in front still sets MessageType but stays in the
            ' text.
            If msg.Contains("MessageType:Warning") = True Then
                msg = msg.Replace(vbCrLf & "MessageType:Warning", "")
                p.MessageType = "Warning"
            End If
            If msg.Contains("MessageType:Informational") = True Then
                msg = msg.Replace(vbCrLf & "MessageType:Informational", "")
                p.MessageType = "Informational"
            End If
            p.ValidationText = msg
        Else
            p.ValidationText = ""
        End If
        'Dont show the tooltips with empty value just like what it WPF does 
        If String.IsNullOrWhiteSpace(p.Text) = False OrElse String.IsNullOrWhiteSpace(p.ValidationText) = False Then
            ' This is reached only when Text or ValidationText has non-whitespace content;
            ' otherwise no adorner is created.
            c.Content = p

            Dim t As New ToolTipBase(Element, c, DisplayDuration)

            ' DisplayTime takes the element's attached DisplayDuration (5 by default) whatever
            ' value was passed to the constructor.
            t.DisplayTime = CInt(Element.GetValue(AdvancedToolTip.DisplayDurationProperty))
            ' The adorner goes on the shell page's layer rather than on the element's own layer,
            ' even though ToolTipBase receives the element.
            Dim a As AdornerLayer = AdornerLayer.GetAdornerLayer(ShellPage.CurrentPage)
            a.Add(t)

        End If

    End Sub

    ''' <summary>
    ''' Disposes the ToolTipBase that raised the event; any other kind of sender is ignored.
    ''' </summary>
    Private Shared Sub ToolTipDone(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim t As ToolTipBase = TryCast(sender, ToolTipBase)

        If t Is Nothing Then
            Return
        End If

        t.Dispose()
    End Sub
    Public Shared Function GetText(ByVal element As DependencyObject) As String
        Return TryCast((element.GetValue(TextProperty)), String)
    End Function

    Public Shared Sub SetText(ByVal element As DependencyObject, ByVal value As String)
        element.SetValue(TextProperty, value)
    End Sub


    Public Shared Function GetDelay(ByVal element As DependencyObject) As Integer
        Return CType(element.GetValue(AdvancedToolTip.DelayProperty), Integer)
    End Function

    Public Shared Sub SetDelay(ByVal element As DependencyObject, ByVal value As Integer)
        element.SetValue(AdvancedToolTip.DelayProperty, value)
    End Sub

    Public Shared Sub OnDisplayDurationChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        If sender Is Nothing Then
            Return
        End If

        ' Each new DisplayDuration is copied into InitialShowDelay on the same element; for
        ' example, setting 8 makes InitialShowDelay 8.
        If e.NewValue IsNot Nothing Then
            sender.SetValue(ToolTipService.InitialShowDelayProperty, e.NewValue)
        End If
    End Sub

    Public Shared Function GetDisplayDuration(ByVal element As DependencyObject) As Integer
        Return CType(element.GetValue(AdvancedToolTip.DisplayDurationProperty), Integer)
    End Function

    Public Shared Sub SetDisplayDuration(ByVal element As DependencyObject, ByVal value As Integer)
        ' InitialShowDelay is written here directly and also through DisplayDuration's callback.
        ' Setting 8 writes it twice. If DisplayDuration is already 8, the callback does not fire,
        ' but the direct write still applies.
        element.SetValue(ToolTipService.InitialShowDelayProperty, value)
        element.SetValue(AdvancedToolTip.DisplayDurationProperty, value)
    End Sub


    Private Shared Sub CloseToolTip(ByVal Element As UIElement)

        Tormevo.Clinic.View.AttachedBehaviors.Extentions.AttachedBehaviorExtentionMethods.RemoveAdornerFromElementWithContentType(Of ToolTipBase)(Element)

    End Sub


End Class
