' Entry of the server stand-in (see StandInServer): Tormevo.ServerStandIn.exe [--port 8790] [--data file].
Imports System.IO
Imports System.Threading

Module Program

    ''' <summary>
    ''' Starts the server stand-in on localhost and serves until the process is stopped.
    ''' </summary>
    Sub Main(args As String())
        Dim port As Integer = 8790
        Dim dataFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "referencedata.txt")
        For i As Integer = 0 To args.Length - 2
            If args(i) = "--port" Then port = CInt(args(i + 1))
            If args(i) = "--data" Then dataFile = args(i + 1)
        Next
        Dim server As New StandInServer(dataFile)
        server.Start(port)
        Console.WriteLine("Server stand-in on http://localhost:{0}/ with {1}. Ctrl+C stops it.", port, dataFile)
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module
