Public Class CaseloadEligibilityDatasetAdd

End Class
