Namespace Tormevo.Framework

    ''' <summary>
    ''' Whether a revealing panel (the validation error summary) shows its content.
    ''' </summary>
    Public Enum RevealStates
        Hidden = 0
        Revealed = 1
    End Enum

End Namespace
