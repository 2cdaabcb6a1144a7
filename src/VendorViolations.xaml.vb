' Declares four violation-related view classes. Only ViolationDefinition has code: a CheckBox
' Checked handler whose body takes no action when the box is checked.
Imports Microsoft.Practices.Prism.Regions
Imports Tormevo.Framework.Base
Imports Microsoft.Practices.Prism
Imports System.Windows.Controls
Imports System.Windows
Imports Microsoft.Practices.Prism.Events
Imports Tormevo.ProxyService.FacadeProxy

Public Class VendorViolationOverridePopup
End Class

Public Class VendorViolations
End Class

Public Class ViolationDefinition
	Private Sub CheckBox_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)

	End Sub
End Class

Public Class Violations
End Class
