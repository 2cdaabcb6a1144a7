Public Partial Class AddCommunicationTypePopupControl

End Class

''' <summary>
''' Declared Friend, so code outside this assembly cannot reach this type by name.
''' </summary>
Friend Class AddCommunicationTypePopup

End Class
