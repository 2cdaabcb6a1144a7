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
