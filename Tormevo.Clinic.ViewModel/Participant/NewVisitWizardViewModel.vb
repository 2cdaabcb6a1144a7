Imports System.Windows.Input
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The new-visit wizard of the open visit: the family's income (income overview) and the
    ''' ineligibility determination of the application, stored with its reason.
    ''' </summary>
    Public Class NewVisitWizardViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            Visit = facade.Search("Visit", Criteria("Status", "Open")).LastOrDefault()
            If Visit IsNot Nothing Then IncomeDetails = facade.Search("Income", Criteria("FamilyId", Visit("FamilyId")))
            DetermineIneligibilityCommand = New RelayCommand(Sub(o) DetermineIneligibility())
        End Sub

#Region "Properties"
        ''' <summary>The open visit; Nothing when none is open.</summary>
        Public ReadOnly Property Visit As DataRecord

        ''' <summary>The income sources of the visit's family.</summary>
        Public ReadOnly Property IncomeDetails As New List(Of DataRecord)

        ''' <summary>The family's yearly income: each source's amount times its payments a year.</summary>
        Public ReadOnly Property TotalAnnualIncome As Decimal
            Get
                Dim total As Decimal
                For Each income As DataRecord In IncomeDetails
                    Dim amount, timesAYear As Decimal
                    If Decimal.TryParse(income("Amount"), amount) AndAlso Decimal.TryParse(If(income("TimesAYear"), "1"), timesAYear) Then total += amount * timesAYear
                Next
                Return total
            End Get
        End Property

        ''' <summary>Why the application is ineligible.</summary>
        Public Property IneligibilityReason As String

        Public ReadOnly Property DetermineIneligibilityCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>Stores the visit's application as ineligible; a reason is required.</summary>
        Private Sub DetermineIneligibility()
            ClearValidationErrors("IneligibilityReason")
            If Visit Is Nothing Then Return
            If String.IsNullOrWhiteSpace(IneligibilityReason) Then
                AddValidationError("IneligibilityReason", New ArgumentException("Give the reason the application is ineligible."))
                Return
            End If
            m_Facade.Save("EligibilityDetermination", New DataRecord With {.Fields = Criteria("VisitId", Visit.Id, "Eligible", "False", "Reason", IneligibilityReason.Trim(), "AnnualIncome", TotalAnnualIncome.ToString())})
            ShowStatus("The application is recorded as ineligible.")
        End Sub
#End Region

    End Class

End Namespace
