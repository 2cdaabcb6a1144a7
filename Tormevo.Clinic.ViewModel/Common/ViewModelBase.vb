Imports System.Collections.ObjectModel

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Base of the view models that the Shell shows: dirty state, page loading and validation errors.
    ''' </summary>
    Partial Public MustInherit Class ViewModelBase
        Inherits NotifyPropertyChangedBase

#Region "Fields"
        Private m_PageIsDirty As Boolean
        Private m_IsPageIsDirtyDisplayed As Boolean
        Private ReadOnly m_ErrorsByProperty As New Dictionary(Of String, List(Of String))
        Private ReadOnly m_ValidationErrors As New ObservableCollection(Of String)
#End Region

#Region "Events"
        ''' <summary>Raised when the Shell has loaded the page of this view model with a new data context.</summary>
        Public Event PageLoaded As EventHandler
#End Region

#Region "Properties"
        ''' <summary>True while the page holds changes that are not saved.</summary>
        Public Property PageIsDirty As Boolean
            Get
                Return m_PageIsDirty
            End Get
            Set(value As Boolean)
                m_PageIsDirty = value
                RaisePropertyChanged("PageIsDirty")
            End Set
        End Property

        ''' <summary>True while the page shows that it holds unsaved changes.</summary>
        Public ReadOnly Property IsPageIsDirtyDisplayed As Boolean
            Get
                Return m_IsPageIsDirtyDisplayed
            End Get
        End Property

        ''' <summary>The messages of the current validation errors, in the order they came.</summary>
        Public ReadOnly Property ValidationErrors As ObservableCollection(Of String)
            Get
                Return m_ValidationErrors
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>Shows or hides the unsaved-changes notice of the page.</summary>
        Public Sub TriggerPageIsDirtyDisplay(isDirty As Boolean)
            m_IsPageIsDirtyDisplayed = isDirty
            RaisePropertyChanged("IsPageIsDirtyDisplayed")
        End Sub

        Public Sub RaisePageLoadedEvent()
            RaiseEvent PageLoaded(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Removes the errors recorded for the property.</summary>
        Public Sub ClearValidationErrors(propertyName As String)
            If m_ErrorsByProperty.Remove(propertyName) Then RefreshValidationErrors()
        End Sub

        ''' <summary>Records the exception's message as an error of the property.</summary>
        Public Sub AddValidationError(propertyName As String, ex As Exception)
            If Not m_ErrorsByProperty.ContainsKey(propertyName) Then m_ErrorsByProperty.Add(propertyName, New List(Of String))
            m_ErrorsByProperty(propertyName).Add(ex.Message)
            RefreshValidationErrors()
        End Sub

        Private Sub RefreshValidationErrors()
            m_ValidationErrors.Clear()
            For Each message As String In m_ErrorsByProperty.Values.SelectMany(Function(messages) messages)
                m_ValidationErrors.Add(message)
            Next
        End Sub
#End Region

    End Class

End Namespace
