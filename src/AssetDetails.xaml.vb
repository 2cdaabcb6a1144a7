''' <summary>
''' Declares the AssetDetails class with no members of its own in this code.
''' </summary>
Public Class AssetDetails

End Class
