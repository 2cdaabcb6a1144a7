''' <summary>
''' Each of these classes may have just one declaration without Partial.
''' </summary>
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

Public Class ParticipantHeaderDetails
End Class

Public Class PregnancyOutcomeControl
End Class

Public Class WomanAnthropometricContact

End Class
