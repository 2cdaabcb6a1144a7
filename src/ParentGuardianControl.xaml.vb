''' <summary>
''' Holds no members; the editor is the empty Grid declared in the XAML.
''' </summary>
Public Class ParentGuardianEditor


End Class
