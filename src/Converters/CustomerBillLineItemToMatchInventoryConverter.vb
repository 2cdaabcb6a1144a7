Namespace Converters

    ''' <summary>Declared among VendorMonitoringVisit's resources; no binding goes through it.</summary>
    Public Class CustomerBillLineItemToMatchInventoryConverter
        Inherits PassThroughValueConverter
    End Class

End Namespace
