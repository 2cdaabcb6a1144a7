' A WPF host that opens a modal window whenever its IsDialogOpen property becomes True, building
' that window from DialogContent, DialogTitle, DialogWidth, DialogHeight and
' DialogContentDataContext. Opening runs inside the IsDialogOpen change callback, which calls
' Show; Show blocks until the window closes and then writes the outcome to IsDialogResultValid.
' The shared IsDialogBeingOpened flag is common to every host and gates opening. It is set before
' Show, and it is cleared only when some host's IsDialogOpen becomes False or when ShowDialog
' throws.
Imports System.Windows.Controls.Primitives
Imports System.Runtime.ExceptionServices
Imports System.Windows

Public Class DialogHost

  ''' <summary>
  ''' Shared by all instances, so while it is True no host opens a window, including a second host
  ''' whose IsDialogOpen becomes True.
  ''' </summary>
  Private Shared IsDialogBeingOpened As Boolean

  Public Shared DialogContentProperty As DependencyProperty = DependencyProperty.Register("DialogContent", GetType(FrameworkElement), GetType(DialogHost))
  Public Shared DialogContentDataContextProperty As DependencyProperty = DependencyProperty.Register("DialogContentDataContext", GetType(Tormevo.Clinic.ViewModel.ViewModelBase), GetType(DialogHost))
  Public Shared DialogTitleProperty As DependencyProperty = DependencyProperty.Register("DialogTitle", GetType(String), GetType(DialogHost))
  Public Shared DialogWidthProperty As DependencyProperty = DependencyProperty.Register("DialogWidth", GetType(Double), GetType(DialogHost))
  Public Shared DialogHeightProperty As DependencyProperty = DependencyProperty.Register("DialogHeight", GetType(Double), GetType(DialogHost))
  ''' <summary>
  ''' This is the only property with a change callback, so assigning it is what drives opening.
  ''' </summary>
  Public Shared IsDialogOpenProperty As DependencyProperty = DependencyProperty.Register("IsDialogOpen", GetType(Boolean), GetType(DialogHost), New PropertyMetadata(AddressOf OnDialogIsOpenChanged))
  ''' <summary>
  ''' Written by Show after the window closes: True only when ShowDialog returned True.
  ''' </summary>
  Public Shared IsDialogResultValidProperty As DependencyProperty = DependencyProperty.Register("IsDialogResultValid", GetType(Boolean), GetType(DialogHost))

  Public Property DialogContent As FrameworkElement
    Get
      Return GetValue(DialogContentProperty)
    End Get
    Set(value As FrameworkElement)
      SetValue(DialogContentProperty, value)
    End Set
  End Property

  Public Property DialogContentDataContext As Tormevo.Clinic.ViewModel.ViewModelBase
    Get
      Return GetValue(DialogContentDataContextProperty)
    End Get
    Set(value As Tormevo.Clinic.ViewModel.ViewModelBase)
      SetValue(DialogContentDataContextProperty, value)
    End Set
  End Property

  Public Property DialogTitle As String
    Get
      Return GetValue(DialogTitleProperty)
    End Get
    Set(value As String)
      SetValue(DialogTitleProperty, value)
    End Set
  End Property

  Public Property DialogWidth As Double
    Get
      Return GetValue(DialogWidthProperty)
    End Get
    Set(value As Double)
      SetValue(DialogWidthProperty, value)
    End Set
  End Property

  Public Property DialogHeight As Double
    Get
      Return GetValue(DialogHeightProperty)
    End Get
    Set(value As Double)
      SetValue(DialogHeightProperty, value)
    End Set
  End Property

  Public Property IsDialogOpen As Boolean
    Get
      Return GetValue(IsDialogOpenProperty)
    End Get
    Set(value As Boolean)
      SetValue(IsDialogOpenProperty, value)
    End Set
  End Property

  Public Property IsDialogResultValid As Boolean
    Get
      Return GetValue(IsDialogResultValidProperty)
    End Get
    Set(value As Boolean)
      SetValue(IsDialogResultValidProperty, value)
    End Set
  End Property

  Private Shared Sub OnDialogIsOpenChanged(sender As DependencyObject, arg As DependencyPropertyChangedEventArgs)
    Dim isOpen As Boolean
    Dim d = DirectCast(sender, DialogHost)
    ' The new value is turned back into a Boolean with ToString and TryParse. For example, if host
    ' A goes True it opens and sets the flag. If host B then goes True before any host goes False,
    ' B does not open.
    If ((Not IsDialogBeingOpened) AndAlso arg.NewValue IsNot Nothing AndAlso Boolean.TryParse(arg.NewValue.ToString(), isOpen)) AndAlso isOpen Then
      IsDialogBeingOpened = True
      ' ShowDialog is modal, so this callback, and the setter that triggered it, return only after
      ' the window closes.
      d.Show()
    ElseIf arg.NewValue IsNot Nothing AndAlso Boolean.TryParse(arg.NewValue.ToString(), isOpen) AndAlso (isOpen = False) Then
      IsDialogBeingOpened = False
    End If
  End Sub

  Private Sub Show()
    Dim win As New Window()
    With win
      ' A width or height of zero or less leaves the Window's own default size.
      If (DialogWidth > 0) Then
        .Width = DialogWidth
      End If
      If (DialogHeight > 0) Then
        .Height = DialogHeight
      End If

      .Title = DialogTitle
      .Content = DialogContent
      .WindowStyle = WindowStyle.ToolWindow
      .ShowInTaskbar = False
      ' Owning the window by the main window keeps the dialog above it.
      .Owner = Application.Current.MainWindow
      .WindowStartupLocation = WindowStartupLocation.CenterScreen
    End With

    Dim contentElement = DirectCast(win.Content, FrameworkElement)

    ' The view model is set on the content element, not on the window, so bindings inside
    ' DialogContent resolve against it.
    contentElement.DataContext = DialogContentDataContext
    Try
      ' The main window is disabled while the dialog is up; a failure here, such as no main
      ' window, is swallowed.
      Application.Current.MainWindow.IsEnabled = False
    Catch ex As Exception
    End Try
    AddHandler win.Loaded, AddressOf DialogWindowLoaded
    ' The exception is held so the main window is re-enabled and the content detached before it is
    ' rethrown.
    Dim showError As Exception = Nothing
    Try
      Dim result = win.ShowDialog()
      ' ShowDialog returns a nullable Boolean; both Nothing and False give False.
      If (result.HasValue AndAlso result.Value = True) Then
        IsDialogResultValid = True
      Else
        IsDialogResultValid = False
      End If
    Catch ex As Exception
      IsDialogResultValid = False
      IsDialogBeingOpened = False
      showError = ex
    End Try

    Try
      Application.Current.MainWindow.IsEnabled = True
    Catch
    End Try

    ' A WPF element can have only one logical parent, so detaching it lets the same DialogContent
    ' go into the next window.
    win.Content = Nothing

    If (showError IsNot Nothing) Then
      ' Rethrowing through ExceptionDispatchInfo keeps the original stack trace.
      ExceptionDispatchInfo.Capture(showError).Throw()
    End If

  End Sub

  ''' <summary>
  ''' Width ends where it started; the two assignments only make WPF re-measure the window after it
  ''' has loaded.
  ''' </summary>
  Private Sub DialogWindowLoaded(sender As Object, e As RoutedEventArgs)
    Dim dialogWindow As Window = DirectCast(e.Source, Window)

    If (dialogWindow IsNot Nothing) Then
      dialogWindow.Width = dialogWindow.Width + 1
      dialogWindow.Width = dialogWindow.Width - 1
    End If
  End Sub

End Class
