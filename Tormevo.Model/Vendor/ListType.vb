Namespace Tormevo.Clinic.Model.Vendor

    ''' <summary>
    ''' The vendor reference lists a view loads by name (detail:ListDetail ListType); each name is
    ''' the data server's list name.
    ''' </summary>
    Public Enum ListType
        ItemKind
        VendorBypassReasonCode
    End Enum

End Namespace
