Imports System
Imports System.ServiceModel
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.AddFoodPackage
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework.Base
Imports System.Windows
Imports Tormevo.Framework
Imports System.Windows.Controls

Public Class CreateAndMaintainInventoryType
End Class

Public Class CreateCustomerServiceIssue

End Class

Partial Class CreateSurveyDistributionList
	''' <summary>
	''' No Handles clause, so this runs only if markup or another part wires it by this exact name.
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
''' Friend limits this view to this assembly; any Partial part must keep Friend or omit access.
''' </summary>
Friend Class GrowthGridPrinterFriendly
End Class
