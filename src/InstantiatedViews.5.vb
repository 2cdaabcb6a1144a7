Imports System.Windows.Controls
Imports System.Windows.Input
Imports Tormevo.Framework.Base
Imports System.Windows
Imports Tormevo.ProxyService.FacadeProxy

''' <summary>
''' No Namespace is declared here, so these names share the project root namespace and must be
''' unique.
''' </summary>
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

Public Class ProcessCalcPicture

End Class

''' <summary>
''' Any other part of this class must be marked Partial and keep Public or omit access.
''' </summary>
Public Class ProcessConnector

End Class

Public Class SystemProcessPicture

End Class

Partial Class ProcessDashboard
    ''' <summary>
    ''' Runs only if wired by name from markup or another part; keep the signature
    ''' MouseButtonEventHandler expects.
    ''' </summary>
    Private Sub Canvas_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

    End Sub
End Class

Partial Class RedemptionProcessFlow

    ''' <summary>
    ''' Wired only by name, so renaming or changing the parameters breaks that wiring.
    ''' </summary>
    Private Sub ProcessConnector_MouseDown(sender As Object, e As MouseButtonEventArgs)

    End Sub
End Class
