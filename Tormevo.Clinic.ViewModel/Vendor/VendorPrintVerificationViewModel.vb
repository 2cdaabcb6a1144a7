Imports Tormevo.Clinic.ViewModel.Events
Imports System.Globalization
Imports System.Windows.Input
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' VendorPrintVerificationView: the user chooses a document (BloodworkPanel list) and prints it;
    ''' each print is recorded with the document, the date and the user.
    ''' </summary>
    Public Class VendorPrintVerificationViewModel
        Inherits VendorViewModelBase

#Region "Fields"
        Private Const Entity As String = "VendorPrintVerification"
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            SelectedLabOrder = New LabOrderChoice()
            PrintCommand = New RelayCommand(AddressOf Print)
        End Sub

        Public ReadOnly Property SelectedLabOrder As LabOrderChoice
        Public ReadOnly Property PrintCommand As ICommand

        ''' <summary>Records the print of the chosen document; without a document nothing is printed.</summary>
        Private Sub Print(parameter As Object)
            ClearValidationErrors("lab_panel_cd")
            If String.IsNullOrEmpty(SelectedLabOrder.lab_panel_cd) Then
                AddValidationError("lab_panel_cd", New ArgumentException("Select the document to print."))
                Return
            End If
            Dim record As New DataRecord()
            record("Document") = SelectedLabOrder.lab_panel_cd
            record("PrintedOn") = Date.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            record("PrintedBy") = If(LoginVM.CurrentUser Is Nothing, Nothing, LoginVM.CurrentUser.Id)
            m_Facade.Save(Entity, record)
            ShowStatus("The print of the document is recorded.")
        End Sub

    End Class

    ''' <summary>The document chosen on VendorPrintVerificationView.</summary>
    Public Class LabOrderChoice
        Public Property lab_panel_cd As String
    End Class

End Namespace
