''' <summary>
''' Declares an empty class with no base type and no members.
''' </summary>
Public Class EBTFarmersMarketDeactivationView
End Class
