' Wraps a WebBrowser as the control's content and exposes page source and script calls as
' dependency properties for binding. Setting Source forwards a non-Nothing Uri to the browser.
' ScriptRunning works as a trigger: setting it True runs ScriptToInvoke with ParamList on the
' browser's dispatcher and sets it back to False. If the control is not loaded yet, the flag stays
' True and the script runs when the browser's Loaded event fires.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Automation

Public Class WebBrowserWrapper
    Inherits System.Windows.Controls.UserControl

    Private _ScriptRunning As Boolean
    ''' <summary>
    ''' Created with the instance and set as Content in the constructor, so it exists before any
    ''' property callback runs.
    ''' </summary>
    Property Browser As New System.Windows.Controls.WebBrowser
#Region "Dependancy Properties"

    Public Shared ReadOnly SourceProperty As DependencyProperty =
        DependencyProperty.Register("Source",
            GetType(Uri),
            GetType(WebBrowserWrapper),
            New PropertyMetadata(Nothing, AddressOf OnSourceChanged))

    Public Shared ReadOnly ScriptToInvokeProperty As DependencyProperty =
        DependencyProperty.Register("ScriptToInvoke",
            GetType(String),
            GetType(WebBrowserWrapper),
            New PropertyMetadata(""))

    ''' <summary>
    ''' When Nothing, the script is invoked with no arguments.
    ''' </summary>
    Public Shared ReadOnly ParamListProperty As DependencyProperty =
        DependencyProperty.Register("ParamList",
            GetType(Object),
            GetType(WebBrowserWrapper),
            New PropertyMetadata(Nothing))

    ''' <summary>
    ''' Only a change to True does anything; resetting to False re-enters the callback, which
    ''' returns at once.
    ''' </summary>
    Public Shared ReadOnly ScriptRunningProperty As DependencyProperty =
        DependencyProperty.Register("ScriptRunning",
            GetType(Boolean),
            GetType(WebBrowserWrapper),
            New PropertyMetadata(False, AddressOf OnScriptRunningChanged))

#End Region

    Public Sub New
        Content = Browser
    End Sub

    Public Property Source As Uri
        Get
            Return GetValue(SourceProperty)
        End Get
        Set(value As Uri)
            SetValue(SourceProperty, value)
        End Set
    End Property

    Public Property ScriptToInvoke As String
        Get
            Return GetValue(ScriptToInvokeProperty)
        End Get
        Set(value As String)
            SetValue(ScriptToInvokeProperty, value)
        End Set
    End Property

    Public Property ParamList As Object
        Get
            Return GetValue(ParamListProperty)
        End Get
        Set(value As Object)
            SetValue(ParamListProperty, value)
        End Set
    End Property

    Public Property ScriptRunning As Boolean
        Get
            Return GetValue(ScriptRunningProperty)
        End Get
        Set(value As Boolean)
            SetValue(ScriptRunningProperty, value)
        End Set
    End Property


    Public Shared Sub OnScriptRunningChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' Ignoring False stops the reset at the end of the instance handler from running the
        ' script again.
        If CBool(e.NewValue) = False Then Return
        CType(d, WebBrowserWrapper).OnScriptRunningChanged(e)
        Return
    End Sub

    Public Shared Sub OnSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, WebBrowserWrapper).OnSourceChanged(e)
        Return
    End Sub

    Public Sub OnSourceChanged(e As DependencyPropertyChangedEventArgs)


        If Browser Is Nothing = False Then
            Dim NewUri As Uri = TryCast(e.NewValue, Uri)
            ' A Nothing value leaves the browser on its current page.
            If NewUri Is Nothing = False Then Browser.Source = NewUri
        End If

    End Sub

    Public Overridable Sub OnScriptRunningChanged(e As DependencyPropertyChangedEventArgs)

        ' Returns before the reset, so a True set before loading stays pending for
        ' OnBrowserLoaded.
        If Me.IsLoaded = False Then Return

        If CBool(e.NewValue) = True Then

            If ScriptToInvoke Is Nothing = False Then
                If ScriptToInvoke <> "" Then
                    ' Dispatcher.Invoke runs the call synchronously on the browser's thread. An
                    ' empty or Nothing script name skips the call, but the flag is still reset.
                    Browser.Dispatcher.Invoke(
                        Sub()
                            If ParamList Is Nothing = False Then
                                Browser.InvokeScript(ScriptToInvoke, ParamList)
                            Else
                                Browser.InvokeScript(ScriptToInvoke)
                            End If

                        End Sub)
                End If
            End If
        End If
        ScriptRunning = False
    End Sub

    Public Overridable Sub OnBrowserLoaded(sender As Object, e As RoutedEventArgs)

        ' Runs a script requested before the control was loaded, then clears the flag either way.
        If ScriptRunning = True Then

            If ScriptToInvoke Is Nothing = False Then
                If ScriptToInvoke <> "" Then
                    Browser.Dispatcher.Invoke(
                        Sub()
                            If ParamList Is Nothing = False Then
                                Browser.InvokeScript(ScriptToInvoke, ParamList)
                            Else
                                Browser.InvokeScript(ScriptToInvoke)
                            End If

                        End Sub)
                End If
            End If
        End If
        ScriptRunning = False

    End Sub

    Public Overridable Sub OnLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The browser's Loaded handler is attached only once this control itself has loaded.
        AddHandler Browser.Loaded, AddressOf OnBrowserLoaded
    End Sub


End Class
