Partial Public Class FamilyAssessmentContactHistory

End Class
