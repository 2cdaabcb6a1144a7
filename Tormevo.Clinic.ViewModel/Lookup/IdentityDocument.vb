Namespace Tormevo.Clinic.ViewModel.Lookup

    ''' <summary>
    ''' A proof-of-identity document type (reference list IdentityDocument); shown by its description.
    ''' </summary>
    Public Class IdentityDocument
        Inherits LookupBase

        Public Property Description As String

        Public Overrides Function ToString() As String
            Return Description
        End Function

    End Class

End Namespace
