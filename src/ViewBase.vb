' Base user control for views: it applies a shared style, exposes Header, Footer and Popups
' dependency properties, and asks the view model to raise property changes when the data context
' changes. On Loaded it listens for binding validation errors and copies exception errors into the
' ViewModelBase data context. It also moves the Popups into the template grid named
' Part_ViewBaseTopMostGrid, wrapping plain elements in a PopupContainer. On Unloaded it stops
' listening and removes a validation summary from that grid. Popups must be filled before Loaded,
' and the data context must be a ViewModelBase for the validation path to work.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Tormevo.Clinic.ViewModel

Public Class ViewBase
    Inherits UserControl
    Implements Framework.IView

#Region " Constructors "

    ''' <summary>
    ''' FindResource throws when the key is missing, so the null check only guards against a
    ''' resource that is not a Style.
    ''' </summary>
    Public Sub New()
        'apply the base style (for popup control templating)
        Dim baseStyle = TryCast(FindResource("ViewBaseStyle"), Style)
        If baseStyle IsNot Nothing Then Me.Style = baseStyle

        ' The metadata default is one collection shared by every ViewBase, so each instance sets
        ' its own through the key; without this, popups added to one view would appear in all of
        ' them.
        Me.SetValue(PopupsPropertyKey, New ObservableCollection(Of FrameworkElement))

        'listen for the data context changing
        AddHandler DataContextChanged, AddressOf OnDataContextChanged
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' No default or change callback, so Footer stays Nothing until a view sets it.
    ''' </summary>
    Public Shared ReadOnly FooterProperty As DependencyProperty = DependencyProperty.Register("Footer", GetType(UIElement), GetType(ViewBase))

    Public Property Footer() As UIElement
        Get
            Return Me.GetValue(FooterProperty)
        End Get
        Set(ByVal value As UIElement)
            Me.SetValue(FooterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(UIElement), GetType(ViewBase))

    Public Property Header() As UIElement
        Get
            Return Me.GetValue(HeaderProperty)
        End Get
        Set(ByVal value As UIElement)
            Me.SetValue(HeaderProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only registration, so only code holding the private key can replace the collection;
    ''' callers add to it instead.
    ''' </summary>
    Private Shared ReadOnly PopupsPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("Popups", GetType(ObservableCollection(Of FrameworkElement)), GetType(ViewBase), New FrameworkPropertyMetadata(New ObservableCollection(Of FrameworkElement)))
    Public Shared ReadOnly PopupsProperty As DependencyProperty = PopupsPropertyKey.DependencyProperty

    ''' <summary>
    ''' Its contents are read only in the Loaded handler, so popups added after the view loads are
    ''' not placed in the grid.
    ''' </summary>
    Public ReadOnly Property Popups() As ObservableCollection(Of FrameworkElement)
        Get
            Return Me.GetValue(PopupsProperty)
        End Get
    End Property

#End Region

#Region " IView Properties "

    Public Property IsCachable() As Boolean Implements Framework.IView.IsCachable
        Get
            Return m_IsCachable
        End Get
        Set(ByVal value As Boolean)
            m_IsCachable = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so every view reports itself cachable unless it sets this to False.
    ''' </summary>
    Private m_IsCachable As Boolean = True

#End Region

#Region " Exception Validation Error Handler "

    ''' <summary>
    ''' Every path sets IsValidating back to False, so the flag is True only while this handler
    ''' runs.
    ''' </summary>
    Private Sub ExceptionValidationErrorHandler(sender As Object, e As RoutedEventArgs)
        ' Only add/remove errors when binding has associated exception.
        Dim validationArgs = TryCast(e, ValidationErrorEventArgs)
        ' DirectCast throws if the error comes from something that is not a FrameworkElement.
        Dim element = DirectCast(e.OriginalSource, FrameworkElement)
        element.SetValue(ValidationBehaviors.IsValidatingProperty, True)

        If validationArgs Is Nothing Then
            element.SetValue(ValidationBehaviors.IsValidatingProperty, False)
            Return
        End If

        Dim sourceTextBox = TryCast(e.OriginalSource, TextBox)
        If sourceTextBox Is Nothing Then
            element.SetValue(ValidationBehaviors.IsValidatingProperty, False)
        Else
            ' A null exception means the error came from a validation rule or error interface
            ' rather than a failed conversion or setter.
            If validationArgs.Error.Exception Is Nothing Then
                'if there's no exception, then the validation error has already been handled by one of the viewmodel properties
                sourceTextBox.SetValue(ValidationBehaviors.IsValidatingProperty, False)
            Else
                ' For a TextBox whose Text is bound to Weight, bindingPath is "Weight"; the old
                ' errors for Weight are cleared, then the binding exception is stored under that
                ' name.
                Dim textBinding As Binding = BindingOperations.GetBinding(sourceTextBox, TextBox.TextProperty)
                Dim bindingPath As String = textBinding.Path.Path
                DirectCast(DataContext, ViewModel.ViewModelBase).ClearValidationErrors(bindingPath)
                DirectCast(DataContext, ViewModel.ViewModelBase).AddValidationError(bindingPath, CType(e, System.Windows.Controls.ValidationErrorEventArgs).Error.Exception)
                sourceTextBox.SetValue(ValidationBehaviors.IsValidatingProperty, False)
            End If
        End If

        ' Do not mark as handled, otherwise binding will not display error
        ' template on TextBox.
    End Sub

    ''' <summary>
    ''' A Nothing data context is skipped; any data context that is not a ViewModelBase makes
    ''' DirectCast throw.
    ''' </summary>
    Private Sub OnDataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim currentViewModel As ViewModelBase = DirectCast(DataContext, ViewModelBase)
        If currentViewModel IsNot Nothing Then DirectCast(currentViewModel, NotifyPropertyChangedBase).RaisePropertyChanged()
    End Sub

    ''' <summary>
    ''' Only delegates to the base class and adds no behaviour.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
    End Sub

#End Region

#Region " Handlers/Helpers "

    ''' <summary>
    ''' Runs on every Loaded; Unloaded removes the handler and clears the field, so a view that is
    ''' added back to the tree listens only once.
    ''' </summary>
    Private Sub UserControlBase_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'set NavigationMode
        ShellPage.SetNavigationModeEvent(ViewModel.Events.NavigationModes.PushContext)

        'Create the validation binding
        m_ErrorEventRoutedEventHandler = New RoutedEventHandler(AddressOf ExceptionValidationErrorHandler)
        ' handledEventsToo is True, so errors already marked handled lower in the tree still
        ' arrive; bindings raise this event only when NotifyOnValidationError is set.
        Me.AddHandler(Validation.ErrorEvent, m_ErrorEventRoutedEventHandler, True)

        'find the top most grid in the template we have just applied
        If Popups.Count > 0 Then
            ' FindName returns Nothing when the template has no such part, and then the popups are
            ' left unplaced.
            Dim popupHostContainer = DirectCast(Template.FindName("Part_ViewBaseTopMostGrid", Me), Grid)
            If popupHostContainer IsNot Nothing Then
                'move items from popups collection into the new popup container
                For Each popup In Popups

                    'popups that are already hosts are added as they are
                    If TypeOf popup Is PopupContainer OrElse TypeOf popup Is ScanningDialogsHost Then
                        ' The parent check stops a host from being added twice when Loaded fires
                        ' again.
                        If Not popupHostContainer.Children.Contains(popup) AndAlso popup.Parent Is Nothing Then
                            popupHostContainer.Children.Add(popup)
                        End If
                    Else
                        'otherwise wrap popups that have no parent yet
                        Dim popupParent As DependencyObject = popup.Parent
                        ' Setting Content below makes the container the popup's parent, so on a
                        ' later Loaded it is skipped instead of being wrapped again.
                        If popupParent Is Nothing Then

                            'then wrap it in a PopupContainer
                            Dim popupHost As New PopupContainer()
                            ' ZIndex 99 keeps the host above grid siblings left at the default of
                            ' 0.
                            popupHost.SetValue(Grid.ZIndexProperty, 99)
                            popupHost.Content = popup
                            ' The attached values are copied once here, not bound, so later
                            ' changes on the popup do not reach its host.
                            popupHost.TitleContent = PopupContainer.GetTitle(popup)
                            ' True maps to Visible and anything else to Collapsed, so the X button
                            ' is hidden unless asked for.
                            If PopupContainer.GetIsXButtonVisible(popup) Then
                                popupHost.XButtonVisibility = Visibility.Visible
                            Else
                                popupHost.XButtonVisibility = Visibility.Collapsed
                            End If
                            If PopupContainer.GetIsExpandCollapseButtonVisible(popup) Then
                                popupHost.ExpandCollapseButtonVisibility = Visibility.Visible
                            Else
                                popupHost.ExpandCollapseButtonVisibility = Visibility.Collapsed
                            End If

                            'setup CommentControl
                            popupHost.ShowCommentsButton = PopupContainer.GetIsCommentsButtonVisible(popup)
                            popupHost.CommentTitleText = PopupContainer.GetPopupCommentTitleText(popup)
                            popupHost.CommentText = PopupContainer.GetPopupCommentText(popup)
                            popupHost.CommentIsReadOnly = PopupContainer.GetPopupCommentIsReadOnly(popup)
                            popupHost.UseThreadedComments = PopupContainer.GetUsePopupThreadedComments(popup)
                            popupHost.ThreadedCommentsViewModel = PopupContainer.GetPopupThreadedCommentsViewModel(popup)
                            popupHost.ThreadedCommentsAddButtonVisible = PopupContainer.GetPopupThreadedCommentsAddButtonVisible(popup)

                            'setup AuditControl
                            popupHost.ShowAuditButton = PopupContainer.GetIsAuditButtonVisible(popup)
                            popupHost.AuditDetailsViewModel = PopupContainer.GetPopupAuditDetailsViewModel(popup)

                            'add it to the popup grid
                            If Not popupHostContainer.Children.Contains(popupHost) Then popupHostContainer.Children.Add(popupHost)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The popup hosts stay in the grid after unloading, which is why Loaded checks parents before
    ''' adding anything.
    ''' </summary>
    Private Sub UserControlBase_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        'remove the validation binding, IF a handler has been setup
        If m_ErrorEventRoutedEventHandler IsNot Nothing Then
            Me.RemoveHandler(Validation.ErrorEvent, m_ErrorEventRoutedEventHandler)
            m_ErrorEventRoutedEventHandler = Nothing
        End If

        'find the top most grid in the template we have just applied
        Dim popupHostContainer = DirectCast(Template.FindName("Part_ViewBaseTopMostGrid", Me), Grid)
        If popupHostContainer IsNot Nothing Then

            'remove the validation summary
            Dim errorSummary = popupHostContainer.GetNamedChild(Of ValidationErrorSummary)("PopupValidationErrorSummary")
            If errorSummary IsNot Nothing Then
                popupHostContainer.Children.Remove(errorSummary)
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Holds the exact delegate passed to AddHandler so that RemoveHandler can detach it; it is
    ''' Nothing before the first Loaded and after each Unloaded.
    ''' </summary>
    Private m_ErrorEventRoutedEventHandler As RoutedEventHandler

End Class
