''' <summary>
''' Declares the InvestigationActionSelect class here without adding any members.
''' </summary>
Public Class InvestigationActionSelect
End Class

Public Class InvestigationClosePopup
End Class
