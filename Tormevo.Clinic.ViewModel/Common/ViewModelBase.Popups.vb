Imports System.Collections.Specialized
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Framework

Namespace Tormevo.Clinic.ViewModel

    Partial Public MustInherit Class ViewModelBase

#Region "Fields"
        Private m_Window As RevealWindow
#End Region

#Region "Properties"
        ''' <summary>
        ''' The state of the validation error summary of this view model. It reveals itself when a
        ''' validation error is added and hides when the last one is cleared.
        ''' </summary>
        Public ReadOnly Property Window As RevealWindow
            Get
                If m_Window Is Nothing Then
                    m_Window = New RevealWindow()
                    AddHandler ValidationErrors.CollectionChanged, AddressOf OnValidationErrorsChangedForSummary
                    m_Window.RevealState = If(ValidationErrors.Count > 0, RevealStates.Revealed, RevealStates.Hidden)
                End If
                Return m_Window
            End Get
        End Property

        ''' <summary>
        ''' True while the validation error summary shows as a popup over the view; False while the
        ''' Shell lists the errors in its footer instead.
        ''' </summary>
        Public Property ShowValidationErrorSummaryPopup As Boolean = True

        ''' <summary>True while the validation error summary shows.</summary>
        Public Property IsValidationErrorSummaryVisible As Boolean
            Get
                Return Window.RevealState = RevealStates.Revealed
            End Get
            Set(value As Boolean)
                Window.RevealState = If(value, RevealStates.Revealed, RevealStates.Hidden)
                RaisePropertyChanged("IsValidationErrorSummaryVisible")
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Hides the validation error summary (Ctrl+Alt+E) until the errors change again.
        ''' </summary>
        Public Sub OnMinimizeValidationErrorSummary(sender As Object)
            IsValidationErrorSummaryVisible = False
        End Sub

        ''' <summary>
        ''' Asks the view to show a message box. The callback runs once the user has pressed a
        ''' button, after this call has returned, with the result and passedParameter.
        ''' </summary>
        Public Sub ShowMessageBox(message As String, title As String, button As MessageBoxButton, image As MessageBoxImage, passedParameter As Object,
                                  callback As Action(Of MessageBoxButtonPressedEventArgs), defaultToNo As Boolean, isApplicationModal As Boolean)
            EventAggregatorservice.EventService.GetEvent(Of Events.ShowMessageBoxEvent)().Publish(
                New MessageBoxRequest With {.Message = message, .Title = title, .Button = button, .Image = image, .PassedParameter = passedParameter,
                                            .Callback = callback, .DefaultToNo = defaultToNo, .IsApplicationModal = isApplicationModal})
        End Sub

        Private Sub OnValidationErrorsChangedForSummary(sender As Object, e As NotifyCollectionChangedEventArgs)
            IsValidationErrorSummaryVisible = ValidationErrors.Count > 0
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' The state of a view model's revealing panel, bound as Window.RevealState.
    ''' </summary>
    Public Class RevealWindow
        Inherits NotifyPropertyChangedBase

        Private m_RevealState As RevealStates

        Public Property RevealState As RevealStates
            Get
                Return m_RevealState
            End Get
            Set(value As RevealStates)
                m_RevealState = value
                RaisePropertyChanged("RevealState")
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The button a user pressed in a message box, with the parameter given when it was asked for.
    ''' </summary>
    Public Class MessageBoxButtonPressedEventArgs
        Inherits EventArgs

        Public Sub New(result As MessageBoxResult, passedParameter As Object)
            Me.Result = result
            Me.PassedParameter = passedParameter
        End Sub

        Public ReadOnly Property Result As MessageBoxResult
        Public ReadOnly Property PassedParameter As Object
    End Class

    ''' <summary>
    ''' A message box that a view model asks the view to show; the view calls Close with the
    ''' button pressed.
    ''' </summary>
    Public Class MessageBoxRequest
        Public Property Message As String
        Public Property Title As String
        Public Property Button As MessageBoxButton
        Public Property Image As MessageBoxImage
        Public Property PassedParameter As Object
        Public Property Callback As Action(Of MessageBoxButtonPressedEventArgs)
        Public Property DefaultToNo As Boolean
        Public Property IsApplicationModal As Boolean

        Public Sub Close(result As MessageBoxResult)
            If Callback IsNot Nothing Then Callback.Invoke(New MessageBoxButtonPressedEventArgs(result, PassedParameter))
        End Sub
    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel.Events

    ''' <summary>Asks the view to show the message box of the payload.</summary>
    Public Class ShowMessageBoxEvent
        Inherits CompositePresentationEvent(Of MessageBoxRequest)
    End Class

End Namespace
