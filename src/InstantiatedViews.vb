' Gathers declarations for many views, and most of them have no members here. Only a few carry
' code. Three Checked handlers and one Canvas mouse-down handler have bodies that take no action.
' ParticipantHeaderDetails is a ContentControl that binds its own Content in its constructor.
' Classes declared Friend, such as Page1 and GrowthGridPrinterFriendly, are visible only inside
' this assembly, while the Public ones can be referenced from other assemblies.
Imports Tormevo.Framework.Base
Imports System
Imports System.ServiceModel
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.AddFoodPackage
Imports Microsoft.Practices.Prism.Regions
Imports System.Windows
Imports Tormevo.Framework
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.Common

Partial Friend Class MonthEndClosing
End Class


Partial Friend Class PerformAForwardSpend
End Class


Public Class RecordReserveorEncumbrance
End Class


Public Class ManageUnallocatedTransactions
End Class

Public Class FoodIssuanceFamilyMembers
End Class

Partial Friend Class DelayedSignatureList
End Class

Partial Friend Class MedicalDocumentationList
End Class

Partial Friend Class ReplaceCurrentMonthFI
End Class

Public Class EBTDeactivation
End Class

Public Class FarmersMarketSeason
End Class

Public Class InvestigateFoodInstrumentsSearchScreen
End Class

Public Class MaintainFoodInformation
End Class

Public Class MedicalDocumentationView
End Class

Partial Friend Class ModifyRebateContract
End Class

Public Class NteApplyPricingTierRules
End Class

Public Class NteApproval
End Class

Partial Friend Class NTERuleSetDefinition
End Class

Public Class NTEUpdate
End Class

Public Class PrescribeFoodView
End Class

Public Class VoidFarmersMarketFoodInstruments
End Class

''' <summary>
''' Friend limits Page1 to this assembly, unlike the Public view classes around it.
''' </summary>
Friend Class Page1
End Class

Partial Class CaseAppeal

End Class

Partial Class CaseHearing

End Class

Partial Class CaseFile

End Class

Partial Class CaseFileSearch

End Class

Partial Class CaseInvestigation

End Class

Partial Class CaseSanctions

End Class

Public Class CreateAndMaintainInventoryType
End Class

Public Class CreateCustomerServiceIssue

End Class

Partial Class CreateSurveyDistributionList
	''' <summary>
	''' Matches the RoutedEventHandler signature so markup can attach it to a RadioButton's Checked
	''' event; checking a button runs no code here.
	''' </summary>
	Private Sub RadioButton_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)

	End Sub
End Class

Public Class MaintainCustomerServiceIssue

End Class

Partial Class SurveyDistributionListExportPopup
End Class

Public Class WaitListRemove
End Class

''' <summary>
''' Declared Friend, so only code in this assembly can create or reference it.
''' </summary>
Friend Class GrowthGridPrinterFriendly
End Class

Public Class ProcessDetails
End Class

Partial Class ExceptionDetails
End Class

Public Class WaitListConfiguration
End Class

Public Class WaitList
End Class

Public Class WaitListDefinition
End Class

Public Class WaitListManagement
End Class

Public Class ClinicProcessFlow
End Class

Partial Class EBTBatchProcess
End Class

Partial Class FinanceProcessFlow

End Class

Partial Friend Class BatchFileProcessDetail
End Class

Public Class CalcProcessDetail

End Class

Public Class FileProcessDetail

End Class

Partial Class FIRejectionOverride
End Class

Public Class FIDetailsForInvestigateSearchScreen
End Class

Partial Class ProcessDashboard
    ''' <summary>
    ''' The MouseButtonEventArgs parameter is why System.Windows.Input is imported; a left-button
    ''' press on the Canvas triggers no work in this body.
    ''' </summary>
    Private Sub Canvas_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

    End Sub
End Class

Public Class MinimumInventoryDefinitions
End Class

Public Class InventoryAuditFirstVisit
End Class

Public Class InventoryAuditSecondVisit
End Class

Public Class InvestigationSummary
End Class

Public Class ComplianceBuyClosePopup
End Class

Public Class ComplianceBuyPrintConfirmation
End Class

Partial Class InventoryAuditCalculationResult
End Class

Public Class InventoryAuditClosePopup
End Class

Public Class InventoryAuditFoodInstrument
End Class

Public Class UserControl1

End Class

Public Class UserControl2

End Class

Public Class VendorAuthorizationDetailPopup

End Class

Public Class VendorComplaint

End Class

Public Class VendorPortalAddUserPopup

End Class

Partial Class VendorPortalUserPasswordResetPopup

End Class

Partial Class VendorPortalVendorSearch

End Class

Public Class VendorTerminate

End Class

Partial Public Class ViolationDefinitionControl
	''' <summary>
	''' Has the RoutedEventHandler shape that a CheckBox Checked event needs in markup; the body
	''' does nothing when the box is checked.
	''' </summary>
	Private Sub CheckBox_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)

	End Sub
End Class

Partial Class VendorRiskAnalysisFISettings

End Class

Partial Public Class VendorCommunicationIndividualPopup
	''' <summary>
	''' Same empty Checked handler shape as in ViolationDefinitionControl, declared separately
	''' because each partial class needs its own member.
	''' </summary>
	Private Sub CheckBox_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)

	End Sub
End Class

Public Class VendorViolationChoices

End Class

Public Class VendorViolationDetail

End Class

Public Class BloodworkContactView
End Class

Public Class ChildAnthropometricContact
End Class

Public Class FoodPurchaseSizeControl
End Class

Public Class FamilyAssessment
End Class

Public Class LeadTestContactView
End Class

''' <summary>
''' The callout of a participant header icon: shows the participant it is opened for (the DataContext
''' that AdornedPanelService hands the callout) through that type's data template.
''' </summary>
Public Class ParticipantHeaderDetails
    Inherits ContentControl

    ''' <summary>
    ''' Sets up the binding at construction, so it applies to whatever DataContext arrives later,
    ''' whether assigned directly or inherited from a parent element.
    ''' </summary>
    Public Sub New()
        ' A Binding with no Path and no Source resolves to the element's own DataContext, so
        ' Content mirrors it: if DataContext changes from participant A to B, Content becomes B
        ' and the ContentControl picks the DataTemplate matching B's type. Assigning Content
        ' directly later would replace this one-way binding.
        SetBinding(ContentProperty, New System.Windows.Data.Binding())
    End Sub
End Class

Public Class PregnancyOutcomeControl
End Class

Public Class WomanAnthropometricContact

End Class
