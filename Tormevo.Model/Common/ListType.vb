Namespace Tormevo.Clinic.Model.Common

    ''' <summary>
    ''' The reference lists a view loads by name (detail:ListDetail ListType); each name is the
    ''' data server's list name.
    ''' </summary>
    Public Enum ListType
        Vendor
        ItemKind
        SearchStoreNumber
        Salutation
        HowDidYouHear
        Ranking
        BloodworkPanel
    End Enum

End Namespace
