Public Class MCHProductInventory

End Class
