' Stand-in for an IP2 controller's REST API, which can't be had here: the program.
'   mono IP2Rest.exe [--port 80] [--user admin] [--password admin] [--model-id IP2Controller] [--files FOLDER]
' listens on 127.0.0.1 and answers as the controller until it is stopped.
Public Module Program

    Public Const DefaultPort As Integer = 80

    Public Function Main(args As String()) As Integer
        Dim port As Integer = DefaultPort
        Dim device As New IP2StandInDevice()
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--user" : device.UserName = args(i + 1)
                Case "--password" : device.Password = args(i + 1)
                Case "--model-id" : device.ModelId = args(i + 1)
                Case "--files" : device.FilesFolder = args(i + 1)
                Case Else
                    Console.Error.WriteLine("usage: IP2Rest [--port N] [--user NAME] [--password WORD] [--model-id ID] [--files FOLDER]")
                    Return 2
            End Select
        Next

        Dim server As New IP2RestStandInServer(device, port)
        Console.WriteLine("IP2 REST stand-in listening on 127.0.0.1:{0}", port)
        server.Run()
        Return 0
    End Function

End Module
