Public Partial Class CaseloadEligibilityDatasetAdd

End Class
