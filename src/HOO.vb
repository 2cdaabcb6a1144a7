''' <summary>
''' Plain data classes: a document number paired with a named type.
''' </summary>
Public Class IdentityDocument2

	Public Property Type As IdentityDocumentType
	Public Property Number As String

End Class

Public Class IdentityDocumentType
	Property Name As String
End Class
