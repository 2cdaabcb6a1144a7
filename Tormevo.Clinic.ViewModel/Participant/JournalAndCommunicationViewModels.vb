Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The detail of a nutrition journal transaction: the audit detail of a stored transaction,
    ''' or, while none is chosen, the contact of the transaction being made (CurrentDetail).
    ''' </summary>
    Public Class JournalTransactionNutritionDetailViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        ''' <summary>
        ''' Stays Nothing until ShowTransaction finds a stored transaction, and returns to Nothing
        ''' when a lookup fails.
        ''' </summary>
        Private m_Editable As JournalTransactionDetailNutritional
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            ' ServedBy is read from LoginVM.CurrentUser once, at construction, and is Nothing when
            ' no user is set then.
            CurrentDetail = New CurrentJournalTransactionDetail With {.ServedBy = If(LoginVM.CurrentUser Is Nothing, Nothing, LoginVM.CurrentUser("FullName"))}
            ' The command parameter is converted with CStr, so a Nothing parameter becomes Nothing
            ' and falls into the empty-id case.
            ShowTransactionCommand = New RelayCommand(Sub(o) ShowTransaction(CStr(o)))
        End Sub

#Region "Properties"
        ''' <summary>The audit detail shown; Nothing while no stored transaction is chosen.</summary>
        Public Property EditableJournalTransactionDetail As JournalTransactionDetailNutritional
            Get
                Return m_Editable
            End Get
            Set(value As JournalTransactionDetailNutritional)
                m_Editable = value
                RaisePropertyChanged("EditableJournalTransactionDetail")
            End Set
        End Property

        Public ReadOnly Property CurrentDetail As CurrentJournalTransactionDetail
        Public ReadOnly Property ShowTransactionCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>Shows the audit detail of the stored transaction; an unknown id shows none.</summary>
        Private Sub ShowTransaction(transactionId As String)
            ' Any error from an earlier lookup is cleared first, so only the outcome of this call
            ' is shown.
            ClearValidationErrors("EditableJournalTransactionDetail")
            ' An empty or Nothing id skips the facade call. An id for which GetRecord returns
            ' Nothing is treated the same way.
            Dim stored As DataRecord = If(String.IsNullOrEmpty(transactionId), Nothing, m_Facade.GetRecord("JournalTransaction", transactionId))
            If stored Is Nothing Then
                AddValidationError("EditableJournalTransactionDetail", New ArgumentException(String.Format("No journal transaction has the id '{0}'.", transactionId)))
                ' Clearing the detail keeps an earlier transaction from staying on screen beside
                ' the error.
                EditableJournalTransactionDetail = Nothing
                Return
            End If
            ' Only four audit fields are copied from the stored record: AuditReasonCode,
            ' AuditReasonText, Source and IpAddress.
            EditableJournalTransactionDetail = New JournalTransactionDetailNutritional With {.AuditReasonCode = stored("AuditReasonCode"), .AuditReasonText = stored("AuditReasonText"), .SourceDescription = stored("Source"), .IpAddress = stored("IpAddress")}
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Search of the communications: by direction and communication type; Reset clears both.
    ''' </summary>
    Public Class MyCommunicationsSearchViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            SearchCommand = New RelayCommand(Sub(o) Search())
            ResetCommand = New RelayCommand(Sub(o) Reset())
        End Sub

#Region "Properties"
        Public Property DirectionCode As String
        Public Property CommunicationTypeCode As String
        Public ReadOnly Property Results As New ObservableCollection(Of DataRecord)
        Public ReadOnly Property SearchCommand As ICommand
        Public ReadOnly Property ResetCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>Finds the communications of the direction and type chosen; one of them is required.</summary>
        Private Sub Search()
            ClearValidationErrors("DirectionCode")
            ' Results are cleared before validation, so a rejected search also leaves the grid
            ' empty.
            Results.Clear()
            ' The search is rejected only when both codes are empty; either one alone is enough to
            ' run it.
            If String.IsNullOrEmpty(DirectionCode) AndAlso String.IsNullOrEmpty(CommunicationTypeCode) Then
                AddValidationError("DirectionCode", New ArgumentException("Choose a direction or a communication type to search."))
                Return
            End If
            For Each found As DataRecord In m_Facade.Search("Communication", Criteria("Direction", DirectionCode, "CommunicationType", CommunicationTypeCode))
                Results.Add(found)
            Next
            ShowStatus(String.Format("{0} communication(s) found.", Results.Count))
        End Sub

        Private Sub Reset()
            DirectionCode = Nothing
            CommunicationTypeCode = Nothing
            Results.Clear()
            ' DirectionCode and CommunicationTypeCode are auto-properties that raise no change
            ' notification of their own, so both names are raised here to update the bound
            ' choices.
            RaisePropertyChanged("DirectionCode", "CommunicationTypeCode")
        End Sub
#End Region

    End Class

End Namespace
