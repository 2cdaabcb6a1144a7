' Adds attached properties for automatic text selection and context help links. Setting
' AutoSelectText wires a GotFocus handler that selects all the text of the focused TextBox, unless
' that TextBox sets PreventAutoSelectText. HelpLink copies its value into the inheritable
' ContextHelpLink, so elements below the one that set it see the same link; for a ContentPresenter
' the value goes onto its content instead. ShowHelp turns a link, or a default index page when
' none is given, into a help server address and opens it in a browser window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class AttachedProperties
    ''' <summary>
    ''' focus control on gotFocus
    ''' </summary>

    Public Shared ReadOnly AutoSelectTextProperty _
         As DependencyProperty =
             DependencyProperty.RegisterAttached("AutoSelectText",
                                                 GetType(Boolean),
                                                 GetType(AttachedProperties),
                                                 New PropertyMetadata(AddressOf OnAutoSelectTextChanged))

    ''' <summary>
    ''' Registered with no metadata, so its Boolean default is False. OnGotFocus reads it on the
    ''' focused TextBox, which lets one box opt out of select-all while its container has
    ''' AutoSelectText set.
    ''' </summary>
    Public Shared ReadOnly PreventAutoSelectTextProperty _
          As DependencyProperty =
              DependencyProperty.RegisterAttached("PreventAutoSelectText",
                                                  GetType(Boolean),
                                                  GetType(AttachedProperties),
                                                  Nothing)


    ''' <summary>
    ''' The Inherits option makes a value set on one element flow down to its descendants in the
    ''' element tree unless they set their own; OnHelpLinkChanged is the shown code that writes it.
    ''' </summary>
    Public Shared ReadOnly ContextHelpLinkProperty _
      As DependencyProperty =
         DependencyProperty.RegisterAttached("ContextHelpLink",
                                             GetType(String),
                                             GetType(AttachedProperties),
                                             New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits))

    Public Shared ReadOnly HelpLinkProperty _
         As DependencyProperty =
            DependencyProperty.RegisterAttached("HelpLink",
                GetType(String),
                 GetType(AttachedProperties),
                 New FrameworkPropertyMetadata(Nothing, AddressOf OnHelpLinkChanged))

    ''' <summary>
    ''' Any element that never sets this reads True.
    ''' </summary>
    Public Shared ReadOnly ShowContextHelpProperty As DependencyProperty =
          DependencyProperty.RegisterAttached("ShowContextHelp",
                                                 GetType(Boolean),
                                                  GetType(AttachedProperties),
                                                  New UIPropertyMetadata(True))

    Private Shared Sub OnAutoSelectTextChanged(d As DependencyObject,
           e As DependencyPropertyChangedEventArgs)
        Dim fe = TryCast(d, FrameworkElement)
        If fe IsNot Nothing Then
            ' Changed callbacks only run when the value actually changes, so the handler is added
            ' on each switch from False to True and removed on the reverse.
            If CBool(e.NewValue) Then
                AddHandler fe.GotFocus, AddressOf OnGotFocus
            Else
                RemoveHandler fe.GotFocus, AddressOf OnGotFocus
            End If
        End If
    End Sub
    Private Shared Sub OnGotFocus(sender As Object, e As RoutedEventArgs)
        Dim de = TryCast(sender, DependencyObject)
        ' Uses the element holding keyboard focus rather than sender, because GotFocus bubbles:
        ' with AutoSelectText set on a panel, focusing any TextBox inside it reaches this handler
        ' and selects that TextBox's text.
        Dim tb = TryCast(Keyboard.FocusedElement, TextBox)
        If tb IsNot Nothing AndAlso Not CBool(tb.GetValue(PreventAutoSelectTextProperty)) Then
            tb.[Select](0, tb.Text.Length)
        End If
    End Sub
    Private Shared Sub OnLostFocus(sender As Object, e As RoutedEventArgs)
        Dim tb = TryCast(e.Source, TextBox)
        If tb IsNot Nothing Then
            tb.ScrollToHorizontalOffset(tb.GetRectFromCharacterIndex(0).Left)
        End If
    End Sub

    Public Shared Function GetAutoSelectText(target As DependencyObject) As Boolean

        Return DirectCast(target.GetValue(AutoSelectTextProperty), Boolean)

    End Function

    Public Shared Sub SetAutoSelectText(target As DependencyObject, value As Boolean)

        target.SetValue(AutoSelectTextProperty, value)

    End Sub
    Public Shared Function GetPreventAutoSelectText(target As DependencyObject) As Boolean

        Return DirectCast(target.GetValue(PreventAutoSelectTextProperty), Boolean)

    End Function

    Public Shared Sub SetPreventAutoSelectText(target As DependencyObject, value As Boolean)

        target.SetValue(PreventAutoSelectTextProperty, value)

    End Sub

    Public Shared Function GetContextHelpLink(target As DependencyObject) As String

        Return DirectCast(target.GetValue(ContextHelpLinkProperty), String)

    End Function

    Public Shared Sub SetContextHelpLink(target As DependencyObject, value As String)

        target.SetValue(ContextHelpLinkProperty, value)

    End Sub

    Public Shared Function GetHelpLink(target As DependencyObject) As String

        Return DirectCast(target.GetValue(HelpLinkProperty), String)

    End Function

    Public Shared Sub SetHelpLink(target As DependencyObject, value As String)

        target.SetValue(HelpLinkProperty, value)

    End Sub

    Private Shared Sub OnHelpLinkChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim fe = TryCast(d, FrameworkElement)

        If fe IsNot Nothing Then
            ' For a ContentPresenter the link is placed on its Content rather than on the
            ' presenter, and only when that content is a FrameworkElement; otherwise nothing is
            ' set.
            If TypeOf fe Is System.Windows.Controls.ContentPresenter Then
                Dim presenter As System.Windows.Controls.ContentPresenter = DirectCast(fe,
      System.Windows.Controls.ContentPresenter)
                Dim ufe = TryCast(presenter.Content, FrameworkElement)

                If ufe IsNot Nothing Then
                    ufe.SetValue(ContextHelpLinkProperty, e.NewValue)

                End If

            Else
                fe.SetValue(ContextHelpLinkProperty, e.NewValue)

            End If
        End If

    End Sub
    Public Shared Sub ShowHelp(Link As String)

        ' A null or empty Link falls back to the help index value before it is turned into a help
        ' server address.
        Dim HelpLink = If(
            Not String.IsNullOrEmpty(Link),
            Link,
             Tormevo.Clinic.ViewModel.Help.Index)

        Dim helpUri As Uri = Tormevo.ProxyService.WrapperHelper.GetOfflineHelpServerURI(HelpLink)
        Dim LaunchBrowser As New LaunchBrowser
        LaunchBrowser.OpenIEWindow(helpUri.ToString)

    End Sub
    Public Shared Function GetShowContextHelp(element As DependencyObject) As Boolean

        ' GetValue returns Object and the conversion to Boolean is implicit here; the registered
        ' default makes it True when unset.
        Return element.GetValue(ShowContextHelpProperty)

    End Function

    Public Shared Sub SetShowContextHelp(element As DependencyObject, ByVal value As Boolean)

        element.SetValue(ShowContextHelpProperty, value)

    End Sub

End Class
