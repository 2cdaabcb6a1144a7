Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Texts the views show. Other areas add their groups in further Partial parts.
    ''' </summary>
    Partial Public Class StringTable

        ''' <summary>
        ''' Each group is a nested class that holds only constants, so a view reaches a text through
        ''' its full path, such as StringTable.Healthometer.ErrorMessages.NoScaleInstalled.
        ''' </summary>
        Public Class Healthometer
            Public Class ErrorMessages
                Public Const NoScaleInstalled As String = "No scale is installed on this computer, or the scale could not be started."
            End Class
        End Class

        ''' <summary>
        ''' These three texts separate three cases: a pad that could not be started, a pad that is
        ''' not ready, and a signature saved with no file name.
        ''' </summary>
        Public Class Signature
            Public Class ErrorMessages
                Public Const ControlInitializationError As String = "The signature pad could not be started. Check that the pad is connected and the pad type is set for this computer."
                Public Const ControlNotInitializedError As String = "The signature pad is not ready."
                Public Const EmptyFileNameError As String = "No file name was given for the signature."
            End Class
        End Class

    End Class

End Namespace
