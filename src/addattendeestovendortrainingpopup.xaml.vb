Public Partial Class AddAttendeesToVendorTrainingPopupControl

End Class

''' <summary>
''' Friend access limits this type to its own assembly, unlike the public control class.
''' </summary>
Friend Class AddAttendeesToVendorTrainingPopup

End Class
