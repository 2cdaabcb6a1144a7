Friend Class AddAttendeesToVendorTrainingPopup

End Class
