Namespace Tormevo.Logging

    ''' <summary>
    ''' An exception with the message of what was being done, written to the log when saved.
    ''' </summary>
    Public Class ExceptionLog

#Region "Fields"
        Private Shared ReadOnly m_Category As New LogCategory("TormevoHandledException")
        Private ReadOnly m_Message As String
        Private ReadOnly m_Exception As Exception
#End Region

        Public Sub New(message As String, ex As Exception)
            m_Message = message
            m_Exception = ex
        End Sub

#Region "Methods"
        ''' <summary>
        ''' Writes the entry to the log file and returns its id.
        ''' </summary>
        Public Function Save() As String
            Return m_Category.Log(New ApplicationException(m_Message, m_Exception), NavModules.None)
        End Function
#End Region

    End Class

End Namespace
