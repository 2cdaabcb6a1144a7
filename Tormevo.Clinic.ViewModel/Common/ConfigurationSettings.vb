Imports System.Configuration

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Settings of this computer, read from the program's appSettings.
    ''' </summary>
    Public Class ConfigurationSettings

        ''' <summary>The signature pad attached here: "Topaz Systems" or "ePad-ink" (appSettings key SigPadType).</summary>
        Public Shared Function GetSigPadType() As String
            Return ConfigurationManager.AppSettings("SigPadType")
        End Function

        ''' <summary>Addresses of the spell-check dictionaries, one a line (appSettings key CustomSpellCheckDictionaryPaths).</summary>
        Public Shared Function GetCustomSpellCheckDictionaryPaths() As String
            Return ConfigurationManager.AppSettings("CustomSpellCheckDictionaryPaths")
        End Function

    End Class

End Namespace
