Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Traces labelled time marks, with the time since the previous mark, to time navigations.
    ''' </summary>
    Public NotInheritable Class GlobalTimer

        Private Shared ReadOnly m_Watch As Stopwatch = Stopwatch.StartNew()
        Private Shared m_LastMark As TimeSpan

        Public Shared Sub Clock(label As String)
            Dim now As TimeSpan = m_Watch.Elapsed
            Trace.WriteLine(String.Format("{0:0.000}s (+{1:0}ms) {2}", now.TotalSeconds, (now - m_LastMark).TotalMilliseconds, label), "GlobalTimer")
            m_LastMark = now
        End Sub

    End Class

End Namespace
