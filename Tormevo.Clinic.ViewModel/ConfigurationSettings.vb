Imports System.Configuration

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Settings of the program read from its configuration file.
    ''' </summary>
    Partial Public Class ConfigurationSettings

        ''' <summary>
        ''' The addresses of the custom spelling dictionaries, one a line (setting
        ''' CustomSpellCheckDictionaryPaths; by default on the data server of this machine).
        ''' </summary>
        Public Shared Function GetCustomSpellCheckDictionaryPaths() As String
            Return ConfigurationManager.AppSettings("CustomSpellCheckDictionaryPaths")
        End Function

    End Class

End Namespace
