Imports System.Windows.Controls
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.Common
Imports System.Windows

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

''' <summary>
''' Declared in the root namespace alongside the other views here, so the name must stay unique
''' there.
''' </summary>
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
	''' No Handles clause: this runs only if markup or another part wires it by name, so keep name
	''' and signature.
	''' </summary>
	Private Sub CheckBox_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)

	End Sub
End Class

Partial Class VendorRiskAnalysisFISettings

End Class

Partial Public Class VendorCommunicationIndividualPopup
	''' <summary>
	''' Wired by name only; the parameters must stay compatible with RoutedEventHandler.
	''' </summary>
	Private Sub CheckBox_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)

	End Sub
End Class

Public Class VendorViolationChoices

End Class

Public Class VendorViolationDetail

End Class
