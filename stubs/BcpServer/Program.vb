' Stand-in for a BCP server (a Niagara AX station or gateway), which can't be had here: the program.
'   mono BcpServer.exe [--port 1931] [--station BcpStandIn.xml]
' listens on 127.0.0.1 and serves the station file until it is stopped.
Public Module Program

    Public Const DefaultPort As Integer = 1931

    Public Function Main(args As String()) As Integer
        Dim port As Integer = DefaultPort
        Dim stationFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BcpStandIn.xml")
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1))
                ' A station the current folder does not hold is looked for beside the program, where the samples are.
                Case "--station" : stationFile = If(IO.File.Exists(args(i + 1)), args(i + 1), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, args(i + 1)))
                Case Else
                    Console.Error.WriteLine("usage: BcpServer [--port N] [--station FILE]")
                    Return 2
            End Select
        Next

        Dim server As New BcpStandInServer(BcpStation.Load(stationFile), port)
        Console.WriteLine("BCP stand-in listening on 127.0.0.1:{0}", port)
        server.Run()
        Return 0
    End Function

End Module

