''' <summary>
''' Holds no members; the editor is the identity form (IdentityFormControl) declared in the XAML.
''' </summary>
Public Class ParentGuardianEditor


End Class
