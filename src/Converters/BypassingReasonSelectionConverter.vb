Namespace Converters

    ''' <summary>Declared among VendorMonitoringVisit's resources; no binding goes through it.</summary>
    Public Class BypassingReasonSelectionConverter
        Inherits PassThroughValueConverter
    End Class

End Namespace
