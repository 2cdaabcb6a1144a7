Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The vendor application waiting for a decision: VendorApplicationView and its popups
    ''' (approve, deny, send the authorization packet, mark a check item done) share it as data
    ''' context; each popup's command saves the application and goes back.
    ''' </summary>
    Public Class VendorApplicationViewModel
        Inherits VendorViewModelBase

#Region "Fields"
        Private m_Application As DataRecord
        Private m_RejectionReason As String
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            ConfirmApproveCommand = New RelayCommand(AddressOf ConfirmApprove)
            ConfirmDenyCommand = New RelayCommand(AddressOf ConfirmDeny)
            CancelApproveCommand = New RelayCommand(Sub(p) NavigateBack())
            CancelDenyCommand = New RelayCommand(Sub(p) NavigateBack())
            SendAuthorizationPacketCommand = New RelayCommand(AddressOf SendAuthorizationPacket)
            CheckFinishSaveCommand = New RelayCommand(Sub(p) FinishCheckItem(True))
            CheckFinishWithoutSaveCommand = New RelayCommand(Sub(p) FinishCheckItem(False))
            m_Application = If(FindFirst("VendorApplication", "Status", "Pending"), FindFirst("VendorApplication", "Status", "Approved"))
        End Sub

#Region "Properties"
        ''' <summary>The application shown; Nothing when none waits.</summary>
        Public ReadOnly Property Application As DataRecord
            Get
                Return m_Application
            End Get
        End Property

        ''' <summary>Side of the application form shown: Current, or Back for the ownership page.</summary>
        Public Property FlipperSide As String = "Current"

        ''' <summary>True when there is an application and the user may change vendor data.</summary>
        Public ReadOnly Property CanEditApplicationData As Boolean
            Get
                Return m_Application IsNot Nothing AndAlso UserCanEditVendors()
            End Get
        End Property

        ''' <summary>Why the application is denied; required to deny.</summary>
        Public Property RejectionReason As String
            Get
                Return m_RejectionReason
            End Get
            Set(value As String)
                m_RejectionReason = value
                RaisePropertyChanged("RejectionReason")
            End Set
        End Property

        Public ReadOnly Property ConfirmApproveCommand As RelayCommand
        Public ReadOnly Property CancelApproveCommand As RelayCommand
        Public ReadOnly Property ConfirmDenyCommand As RelayCommand
        Public ReadOnly Property CancelDenyCommand As RelayCommand
        Public ReadOnly Property SendAuthorizationPacketCommand As RelayCommand
        Public ReadOnly Property CheckFinishSaveCommand As RelayCommand
        Public ReadOnly Property CheckFinishWithoutSaveCommand As RelayCommand
#End Region

#Region "Methods"
        ''' <summary>Approves the application; the vendor is notified by e-mail on approval.</summary>
        Private Sub ConfirmApprove(parameter As Object)
            If Not RequireApplication() Then Return
            m_Application("Status") = "Approved"
            SaveAndClose("The vendor application is approved.")
        End Sub

        ''' <summary>Denies the application with the reason given; without a reason nothing is saved.</summary>
        Private Sub ConfirmDeny(parameter As Object)
            ClearValidationErrors("RejectionReason")
            If String.IsNullOrWhiteSpace(RejectionReason) Then
                AddValidationError("RejectionReason", New ArgumentException("Enter the reason for the denial."))
                Return
            End If
            If Not RequireApplication() Then Return
            m_Application("Status") = "Denied"
            m_Application("RejectionReason") = RejectionReason.Trim()
            SaveAndClose("The vendor application is denied.")
        End Sub

        ''' <summary>Records the authorization packet as sent; only an approved application has one.</summary>
        Private Sub SendAuthorizationPacket(parameter As Object)
            If Not RequireApplication() Then Return
            If m_Application("Status") <> "Approved" Then
                ShowStatus("Only an approved application has an authorization packet to send.", StatusMessageTypeEnum.Warning)
                Return
            End If
            m_Application("AuthorizationPacketSent") = Date.Today.ToString("yyyy-MM-dd")
            SaveAndClose("The authorization packet is sent.")
        End Sub

        ''' <summary>Marks the check item done, saving the outstanding changes or dropping them first.</summary>
        Private Sub FinishCheckItem(saveChanges As Boolean)
            If Not RequireApplication() Then Return
            If Not saveChanges Then m_Application = m_Facade.GetRecord("VendorApplication", m_Application.Id)
            m_Application("CheckItemDone") = "Y"
            SaveAndClose("The item is marked done.")
        End Sub

        Private Function RequireApplication() As Boolean
            If m_Application IsNot Nothing Then Return True
            ShowStatus("No vendor application is waiting.", StatusMessageTypeEnum.Warning)
            Return False
        End Function

        Private Sub SaveAndClose(message As String)
            m_Application = m_Facade.Save("VendorApplication", m_Application)
            PageIsDirty = False
            RaisePropertyChanged("Application")
            ShowStatus(message)
            NavigateBack()
        End Sub
#End Region

    End Class

End Namespace
