Imports Tormevo.Framework.Base

''' <summary>
''' Public and not Partial, so other parts of this class must say Partial and may not declare a
''' different access.
''' </summary>
Public Class FoodIssuanceFamilyMembers
End Class

Partial Friend Class DelayedSignatureList
End Class

Partial Friend Class MedicalDocumentationList
End Class

Partial Friend Class ReplaceCurrentMonthFI
End Class

Public Class EBTCardIssuanceView
End Class

Public Class EBTDeactivation
End Class

Public Class EditDefaultFoodPackages
End Class

Public Class FarmersMarketSeason
End Class

Public Class InvestigateFoodInstrumentsSearchScreen
End Class

Partial Friend Class IssueFarmersMarketBooklets
End Class

Public Class MaintainFoodInformation
End Class

Public Class MedicalDocumentationView
End Class

Partial Friend Class ModifyRebateContract
End Class

Public Class NteApplyPricingTierRules
End Class

Public Class NteApproval
End Class

Partial Friend Class NTERuleSetDefinition
End Class

Public Class NTEUpdate
End Class

Public Class PrescribeFoodView
End Class

Public Class VoidFarmersMarketFoodInstruments
End Class

''' <summary>
''' Friend keeps this type inside the assembly; a part declaring Public would not compile.
''' </summary>
Friend Class Page1
End Class
