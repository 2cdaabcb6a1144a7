Public Class ComplianceBuyAddItemsPopup

End Class
