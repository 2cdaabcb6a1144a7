Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The fixed texts and names of the program.
    ''' </summary>
    Partial Public Class StringTable

        Public NotInheritable Class CommandNames
            ''' <summary>The view-model command that a popup's X button runs.</summary>
            Public Const CancelCommandName As String = "Cancel"
        End Class

        Public NotInheritable Class ThreadedComments
            Public NotInheritable Class MessageBoxPrompt
                ''' <summary>{0} is " dated (date) at (time)".</summary>
                Public Const DeleteMessage As String = "Delete the comment{0}?"
                Public Const DeleteMessageTitle As String = "Delete Comment"
            End Class
        End Class

    End Class

End Namespace
