' Hosts a Windows Forms signature pad inside a WPF control and connects it to view-model requests
' that arrive through an event aggregator. On Loaded the pad is created and the open, close, save
' and clear events are subscribed; on Unloaded they are unsubscribed, the connection is closed and
' the pad is disposed. Replies go back through the callback carried by each request. The captured
' image is shown in SignatureView, and IsSignatureCaptureInitiated is kept True only while that
' image exists. If the pad or the XAML cannot be built, Border1 shows a red error message instead.
Imports Tormevo.Clinic.ViewModel
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' Interaction logic for SignaturePadControl.xaml
''' </summary>
Public Partial Class SignaturePadView
    Inherits UserControl

#Region "Class Variables"
    ''' <summary>
    ''' Created in Subscribe and torn down in Unsubscribe; while it is Nothing, open and save
    ''' requests report the "not initialized" error instead of touching hardware.
    ''' </summary>
    Private m_SignaturePadAxCtrl As SignaturePadWinFormUserControl
    ''' <summary>
    ''' Keeps Subscribe from running twice for repeated Loaded events; Unloaded resets it so the
    ''' next Loaded builds a fresh pad.
    ''' </summary>
    Private m_LoadedOnce As Boolean
#End Region

#Region "Public Instance Constructor"
    ''' <summary>
    ''' If InitializeComponent throws, the exception is absorbed and Border1's content is swapped
    ''' for a red, wrapped error message, so the view still appears.
    ''' </summary>
    Public Sub New()
        Try
            Me.InitializeComponent()
        Catch ex As Exception
            Dim errorTextBlock = New TextBlock()
            errorTextBlock.Text = Tormevo.Clinic.ViewModel.StringTable.Signature.ErrorMessages.ControlInitializationError
            errorTextBlock.TextWrapping = TextWrapping.Wrap
            errorTextBlock.Padding = New Thickness(10)
            errorTextBlock.VerticalAlignment = VerticalAlignment.Center
            errorTextBlock.Foreground = New SolidColorBrush(Colors.Red)
            errorTextBlock.FontWeight = FontWeights.Bold

            Me.Border1.Child = errorTextBlock

        End Try
    End Sub
#End Region

#Region "Dependency Property Registration"
    ''' <summary>
    ''' Defaults to False; every change runs OnIsSignatureCaptureInitiated, which can push the value
    ''' back to False.
    ''' </summary>
    Public Shared ReadOnly IsSignatureCaptureInitiatedProperty As DependencyProperty = _
    DependencyProperty.Register("IsSignatureCaptureInitiated", GetType(Boolean), GetType(SignaturePadView), New FrameworkPropertyMetadata(False, AddressOf OnIsSignatureCaptureInitiated))
    Public Property IsSignatureCaptureInitiated As Boolean
        Get
            Return CBool(GetValue(IsSignatureCaptureInitiatedProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsSignatureCaptureInitiatedProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' The shared callback only forwards to the instance method of the same name, and does nothing
    ''' if the target is not a SignaturePadView.
    ''' </summary>
    Public Shared Sub OnIsSignatureCaptureInitiated(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim pObj As SignaturePadView = TryCast(d, SignaturePadView)
        If pObj Is Nothing Then Return
        pObj.OnIsSignatureCaptureInitiated(e)
    End Sub

    ''' <summary>
    ''' Defaults to False and has both a change callback and a coercion callback, each forwarded to
    ''' an instance method.
    ''' </summary>
    Public Shared ReadOnly IsActiveProperty As DependencyProperty =
       DependencyProperty.Register("IsActive",
              GetType(Boolean), GetType(SignaturePadView),
              New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnIsActiveChanged), AddressOf OnIsActiveCoerced))
    Public Property IsActive As Boolean
        Get
            Return CType(GetValue(IsActiveProperty), Boolean)

        End Get
        Set(value As Boolean)
            SetValue(IsActiveProperty, value)
        End Set
    End Property
    Private Shared Sub OnIsActiveChanged(d As DependencyObject,
            e As DependencyPropertyChangedEventArgs)
        Dim pObj As SignaturePadView = TryCast(d, SignaturePadView)
        If pObj Is Nothing Then Return
        pObj.OnIsActiveChanged(e)
    End Sub
    ''' <summary>
    ''' When the target is not a SignaturePadView, the incoming value is returned unchanged, so
    ''' coercion has no effect.
    ''' </summary>
    Private Shared Function OnIsActiveCoerced(d As DependencyObject, Value As Object) As Object
        Dim pObj As SignaturePadView = TryCast(d, SignaturePadView)
        If pObj Is Nothing Then Return Value
        Return pObj.OnIsActiveCoerced(Value)
    End Function
    Sub OnIsActiveChanged(e As DependencyPropertyChangedEventArgs)
        'Called after the IsActiveProperty value has been changed,
        'typically after Coerce.

        'If you need to exercise additional logic after the value of
        'a dependency property has been set, you should do so here.
    End Sub
    ''' <summary>
    ''' Returns the value as given, so setting True stores True and setting False stores False.
    ''' </summary>
    Function OnIsActiveCoerced(Value As Object) As Object
        'Called before the IsActiveProperty value is changed

        'If you need to coerce the value as it is being set, you should
        '...*enforce the minimum, maximum, or forbid the change in total*...
        '...do so here...

        'Return coerced value:
        Return Value
    End Function
#End Region

#Region "Dependency Property OnChanged events."
    ''' <summary>
    ''' Holds the rule that the flag can only be True while an image is shown: setting True while
    ''' SignatureView.Source is Nothing is immediately reverted to False.
    ''' </summary>
    Public Sub OnIsSignatureCaptureInitiated(e As DependencyPropertyChangedEventArgs)
        If SignatureView.Source Is Nothing Then
            IsSignatureCaptureInitiated = False
        End If
    End Sub

#End Region

#Region "Signature CaptureInitiated Event Handlers"

#Region "Subject to OnChanged Dependency Property Event"
    ''' <summary>
    ''' Attempts to open the pad connection and reports the resulting IsConnectionOpen state; if the
    ''' pad has not been created, it reports False with the not-initialized message.
    ''' </summary>
    Private Sub OnOpenConnection(ByVal e As SignaturePadRequestEventArgs)
        Dim connectionOpen As Boolean = False
        Dim errorString As String = Nothing
        If (m_SignaturePadAxCtrl IsNot Nothing) Then
            m_SignaturePadAxCtrl.OpenConnection()
            connectionOpen = m_SignaturePadAxCtrl.IsConnectionOpen
        Else
            errorString = StringTable.Signature.ErrorMessages.ControlNotInitializedError
        End If

        ' The callback is optional; without one, the result of the open attempt is not reported
        ' anywhere.
        If e.Callback IsNot Nothing Then
            e.Callback(New SignaturePadResponseEventArgs(connectionOpen, errorString))
        End If

    End Sub
#End Region
#Region "Subject to OnChanged Dependency Property Event"
    ''' <summary>
    ''' Invoked both by the close event and by Unsubscribe. Any exception from the pad, including
    ''' one raised when no pad exists, is caught and the method returns normally.
    ''' </summary>
    Private Sub OnCloseConnection(ByVal param As Object)
        ' Errors during clean up are swallowed, not logged.
        Try
            m_SignaturePadAxCtrl.CloseConnection()
        Catch ex As Exception
            Dim error_message As String = "Error"
        End Try
    End Sub
#End Region
#Region "Subject to OnChanged Dependency Property Event"
    ''' <summary>
    ''' FilePath carries either the saved path or an error text, and SavedStatus tells the receiver
    ''' which one it is. For example, an empty ParamString yields (False, EmptyFileNameError).
    ''' </summary>
    Private Sub OnSaveToFile(ByVal e As SignaturePadRequestEventArgs)
        Dim SavedStatus As Boolean = False
        Dim FilePath As String = Nothing
        Try
            ' Every failure is reported through the callback, never dropped silently.
            If (m_SignaturePadAxCtrl IsNot Nothing) Then
                If Not String.IsNullOrEmpty(e.ParamString) Then
                    SavedStatus = m_SignaturePadAxCtrl.SaveSignatureToFile(e.ParamString, FilePath)
                    ' The requested path is reported only on success; on a False return, FilePath
                    ' is not assigned here.
                    If SavedStatus Then FilePath = e.ParamString
                Else
                    FilePath = StringTable.Signature.ErrorMessages.EmptyFileNameError
                End If

            Else
                FilePath = StringTable.Signature.ErrorMessages.ControlNotInitializedError
            End If
        Catch ex As Exception
            ' An exception text is placed in the same slot as the other errors, with SavedStatus
            ' still False.
            FilePath = ex.Message()
        Finally
            ' Because this runs in Finally, the callback fires exactly once per request when one
            ' is supplied, whatever path was taken above.
            If e.Callback IsNot Nothing Then
                e.Callback(New SignaturePadResponseEventArgs(SavedStatus, FilePath))
            End If
        End Try


    End Sub
#End Region


#Region "Subject to OnChanged Dependency Property Event"
    ''' <summary>
    ''' Clears the pad, the preview image and the flag. Any exception skips the remaining steps and
    ''' is absorbed.
    ''' </summary>
    Private Sub OnClear(ByVal param As Object)
        ' Errors are swallowed, not logged.
        Try
            m_SignaturePadAxCtrl.ClearSignature()
            SignatureView.Source = Nothing
            IsSignatureCaptureInitiated = False
        Catch ex As Exception
            Dim error_message As String = "Error"
        End Try
    End Sub
#End Region
#Region "Subject to OnChanged Dependency Property Event"
    ''' <summary>
    ''' Source must be set before the flag. If the flag were set first while Source was still
    ''' Nothing, OnIsSignatureCaptureInitiated would reset it to False.
    ''' </summary>
    Private Sub UpdateSignatureView(ByVal e As BitmapSource)
        SignatureView.Source = e
        IsSignatureCaptureInitiated = True
    End Sub
#End Region
#Region "Subject to OnChanged Dependency Property Event"
    ''' <summary>
    ''' Attached to IsVisibleChanged, so it fires on both show and hide. Only the hide case clears
    ''' the pad and the preview, which means a hidden view never keeps an old signature.
    ''' </summary>
    Private Sub OnClearSignature(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Errors are swallowed, not logged.
        Try
            If (Not Me.IsVisible) Then
                m_SignaturePadAxCtrl.ClearSignature()
                SignatureView.Source = Nothing
                IsSignatureCaptureInitiated = False
            End If
        Catch ex As Exception
            Dim error_message As String = "Error"
        End Try
    End Sub
#End Region

#End Region

#Region "Signature PadControl Event Handlers"

    'Loaded/Unloaded events are needed; otherwise, if the VM is shared,
    '  you get multiple subscriptions to the same event.
    Private Sub SignaturePadControl_Loaded(sender As Object, e As RoutedEventArgs)
        ' Runs Subscribe only on the first Loaded after construction or after an Unloaded, so
        ' shared event subscriptions are not added twice.
        If (Not m_LoadedOnce) Then
            Subscribe()
            m_LoadedOnce = True
        End If
    End Sub
    Private Sub SignaturePadControl_Unloaded(sender As Object, e As RoutedEventArgs)
        ' Teardown comes before resetting the guard, so a following Loaded always runs against a
        ' clean state.
        Unsubscribe()
        m_LoadedOnce = False
    End Sub
#End Region

#Region "Subscriber/Unscriber for Signature Event Handlers"
    ''' <summary>
    ''' Reverses Subscribe and then releases the pad. The field is captured first so the pad can
    ''' still be closed and disposed after the field is cleared.
    ''' </summary>
    Private Sub Unsubscribe()

        If (m_SignaturePadAxCtrl IsNot Nothing) Then
            RemoveHandler m_SignaturePadAxCtrl.UpdateSignatureView, AddressOf UpdateSignatureView
        End If
        RemoveHandler Me.IsVisibleChanged, AddressOf OnClearSignature

        ' The flag is reset while still subscribed, so no reader can see a True flag after
        ' teardown.
        IsSignatureCaptureInitiated = False
        EventAggregatorservice.EventService.GetEvent(Of SignaturePadOpenConnectionEvent)().Unsubscribe(AddressOf OnOpenConnection)
        EventAggregatorservice.EventService.GetEvent(Of SignaturePadCloseConnectionEvent)().Unsubscribe(AddressOf OnCloseConnection)
        EventAggregatorservice.EventService.GetEvent(Of SignaturePadSaveToFileEvent)().Unsubscribe(AddressOf OnSaveToFile)
        EventAggregatorservice.EventService.GetEvent(Of SignaturePadClearEvent)().Unsubscribe(AddressOf OnClear)

        'Clean up and reset to initial state -- yes this is necessary
        Dim padCtrl As SignaturePadWinFormUserControl = m_SignaturePadAxCtrl
        If (padCtrl IsNot Nothing) Then
            ' The connection is closed while the pad still exists, because OnCloseConnection reads
            ' the field that is cleared next.
            OnCloseConnection(Nothing)
        End If
        m_SignaturePadAxCtrl = Nothing
        ' The host drops the pad before it is disposed, so the host no longer refers to the
        ' disposed control.
        WinFormsHost.Child = Nothing
        If (padCtrl IsNot Nothing) Then
            padCtrl.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Builds a new pad, places it in WinFormsHost and wires the local and aggregator handlers. If
    ''' any step throws, the error message replaces Border1's content, and the steps already
    ''' completed stay in place.
    ''' </summary>
    Private Sub Subscribe()
        Try
            m_SignaturePadAxCtrl = New SignaturePadWinFormUserControl()
            WinFormsHost.Child = m_SignaturePadAxCtrl

            AddHandler m_SignaturePadAxCtrl.UpdateSignatureView, AddressOf UpdateSignatureView
            AddHandler Me.IsVisibleChanged, AddressOf OnClearSignature

            ' ThreadOption.UIThread makes the aggregator deliver these requests on the UI thread,
            ' where the WPF elements and the hosted pad can be touched.
            EventAggregatorservice.EventService.GetEvent(Of SignaturePadOpenConnectionEvent)().Subscribe(AddressOf OnOpenConnection, ThreadOption.UIThread)
            EventAggregatorservice.EventService.GetEvent(Of SignaturePadCloseConnectionEvent)().Subscribe(AddressOf OnCloseConnection, ThreadOption.UIThread)
            EventAggregatorservice.EventService.GetEvent(Of SignaturePadSaveToFileEvent)().Subscribe(AddressOf OnSaveToFile, ThreadOption.UIThread)
            EventAggregatorservice.EventService.GetEvent(Of SignaturePadClearEvent)().Subscribe(AddressOf OnClear, ThreadOption.UIThread)
        Catch ex As Exception

            Dim errorTextBlock = New TextBlock()
            errorTextBlock.Text = Tormevo.Clinic.ViewModel.StringTable.Signature.ErrorMessages.ControlInitializationError
            errorTextBlock.TextWrapping = TextWrapping.Wrap
            errorTextBlock.Padding = New Thickness(10)
            errorTextBlock.VerticalAlignment = VerticalAlignment.Center
            errorTextBlock.Foreground = New SolidColorBrush(Colors.Red)
            errorTextBlock.FontWeight = FontWeights.Bold

            Me.Border1.Child = errorTextBlock

        End Try
    End Sub

#End Region

End Class
