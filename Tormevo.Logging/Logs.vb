Imports System.IO

Namespace Tormevo.Logging

    ''' <summary>
    ''' The area of the program an entry was logged from.
    ''' </summary>
    Public Enum NavModules
        None
        NoModule = None
    End Enum

    ''' <summary>
    ''' The log categories that the program writes to.
    ''' </summary>
    Public NotInheritable Class Logs

#Region "Categories"
        Public Shared ReadOnly TormevoConnectionException As New LogCategory("TormevoConnectionException")
        Public Shared ReadOnly TormevoUnhandledException As New LogCategory("TormevoUnhandledException")
#End Region

#Region "Properties"
        ''' <summary>
        ''' The file entries are appended to; the user's temp folder unless set.
        ''' </summary>
        Public Shared Property LogFilePath As String = Path.Combine(Path.GetTempPath(), "Tormevo.Clinic.log")
#End Region

    End Class

    ''' <summary>
    ''' One log category. Each entry gets an id that the error screen shows, so a support call can
    ''' find the entry in the log file.
    ''' </summary>
    Public Class LogCategory

#Region "Fields"
        Private ReadOnly m_Name As String
        Private Shared ReadOnly m_Locker As New Object
#End Region

        Public Sub New(name As String)
            m_Name = name
        End Sub

#Region "Methods"
        ''' <summary>
        ''' Writes the exception, its inner exceptions and the module to the log file and the trace,
        ''' and returns the id of the entry.
        ''' </summary>
        Public Function Log(ex As Exception, navModule As NavModules) As String
            Dim logId As String = DateTime.Now.ToString("yyyyMMddHHmmss") & "-" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim entry As String = String.Format("{0} [{1}] {2} {3}: {4}{5}", DateTime.Now.ToString("o"), logId, m_Name, navModule, ex, Environment.NewLine)
            Trace.TraceError(entry)
            SyncLock m_Locker
                File.AppendAllText(Logs.LogFilePath, entry)
            End SyncLock
            Return logId
        End Function
#End Region

    End Class

End Namespace
