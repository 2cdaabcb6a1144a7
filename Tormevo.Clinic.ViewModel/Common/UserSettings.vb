Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The signed-in user's preferences for how the program behaves.
    ''' </summary>
    Public NotInheritable Class UserSettings

        ''' <summary>The settings of the user of this program.</summary>
        Public Shared ReadOnly Property Instance As New UserSettings

        ''' <summary>
        ''' True opens a control's tooltip when it gets keyboard focus; False (the default) opens
        ''' it on focus only when the control shows a validation error.
        ''' </summary>
        Public Property DisplayToolTipOnKeyboardFocus As Boolean

    End Class

End Namespace
