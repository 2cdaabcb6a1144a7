Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.Clinic.ViewModel

Partial Friend Class VendorCorporate
    Inherits System.Windows.Controls.ViewBase

End Class
