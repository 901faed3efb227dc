''' <summary>Runs a program of the suite under Mono and keeps what it printed.</summary>
Public Class ProgramRun
    Public Property ExitCode As Integer
    Public Property Output As String
    Public Property ErrorOutput As String

    Public Shared Function Start(exePath As String, ParamArray args As String()) As ProgramRun
        Dim info As New ProcessStartInfo("mono", """" & exePath & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(info)
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return New ProgramRun With {.ExitCode = p.ExitCode, .Output = out, .ErrorOutput = err.Result}
        End Using
    End Function

    ''' <summary>The path of an assembly built beside the tests.</summary>
    Public Shared Function Beside(fileName As String) As String
        Return Path.Combine(Path.GetDirectoryName(New Uri(GetType(ProgramRun).Assembly.CodeBase).LocalPath), fileName)
    End Function
End Class

''' <summary>A temporary folder removed after the test.</summary>
Public Class TempFolder
    Implements IDisposable
    Public ReadOnly Property Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "braretix-tests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Path, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>The objects of a resource tree and all below them.</summary>
Public Module DisplayableObjects
    Public Iterator Function AllObjects(objects As IEnumerable(Of Braretix.Network.Win.ObjectTree.IDisplayableObject)) As IEnumerable(Of Braretix.Network.Win.ObjectTree.IDisplayableObject)
        For Each obj In objects
            Yield obj
            For Each child In AllObjects(obj.DisplayableObjects)
                Yield child
            Next
        Next
    End Function
End Module

''' <summary>Programs too large for a device's code file: a long chain of additions, little RAM and much code.</summary>
Public Module LongPrograms
    ''' <summary>Adds to the sheet a chain of count Add blocks from the first output, each with a constant, and gives the last output.</summary>
    Public Function AddChainOfAdditions(sheet As Braretix.Gpl.Model.DrawingDocument, first As Braretix.Gpl.Model.Shapes.Blocks.IOutputPort, count As Integer) As Braretix.Gpl.Model.Shapes.Blocks.IOutputPort
        Dim previous = first
        For i = 1 To count
            Dim constant As New Braretix.Gpl.Model.Shapes.Blocks.InternalConstantNumeric(i), add As New Braretix.Gpl.Model.Shapes.Blocks.Add()
            sheet.Shapes.Add(constant)
            sheet.Shapes.Add(add)
            Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(previous, add.InputPorts("Input1"))
            Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(constant.OutputPorts(0), add.InputPorts("Input2"))
            previous = add.OutputPorts(0)
        Next
        Return previous
    End Function
End Module

''' <summary>Local servers the tests start: a free port for them, and the BCP stand-in (stubs/BcpServer) on one.</summary>
Public Module LocalServers
    ''' <summary>A local TCP port no listener holds now.</summary>
    Public Function FreePort() As Integer
        Dim listener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = DirectCast(listener.LocalEndpoint, System.Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>Starts it with a station file (a bare name stands beside it; none: its own station) and waits for its first line.</summary>
    Public Function StartBcpStandIn(ByRef port As Integer, Optional stationFile As String = Nothing) As Process
        port = FreePort()
        Dim folder As String = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "BcpServer", "bin", "Debug"))
        Dim arguments As String = String.Format("""{0}"" --port {1}", Path.Combine(folder, "BcpServer.exe"), port)
        If stationFile IsNot Nothing Then arguments &= String.Format(" --station ""{0}""", Path.Combine(folder, stationFile))
        Dim standIn = Process.Start(New ProcessStartInfo("mono", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        standIn.StandardOutput.ReadLine()
        Return standIn
    End Function
End Module

''' <summary>The Scheduler (011) as its program starts it, on the BCP stand-in (stubs/BcpServer).</summary>
Public Module SchedulerWindow
    ''' <summary>Runs the test with the stand-in's port and the shown main window, the LON device templates it discovers held (HeldWrites); the application is closed and the stand-in stopped after.</summary>
    Public Sub RunSchedulerOnBcpStandIn(test As Action(Of Integer, Braretix.Scheduler.Main), Optional stationFile As String = Nothing)
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port, stationFile)
        Braretix.Scheduler.SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
        Try
            Using form As New Braretix.Scheduler.Main()
                form.Show()
                Windows.Forms.Application.DoEvents()
                Try
                    WithDiscoveredTemplatesHeld(Sub() test(port, form))
                Finally
                    ' The application first, while its window stands: a connection lost in between is then posted to a window that still exists.
                    Braretix.Scheduler.SchedulerApplication.Instance?.Dispose()
                End Try
            End Using
        Finally
            Braretix.Scheduler.SchedulerApplication.Instance?.Dispose()
            standIn.Kill()
        End Try
    End Sub

    ''' <summary>RunSchedulerOnBcpStandIn with the application and the stand-in's Controller1 over BACnet AX, connected to first unless told not.</summary>
    Public Sub RunSchedulerOnControllerOne(test As Action(Of Braretix.Scheduler.SchedulerApplication, Braretix.Network.Data.IDevice), Optional connect As Boolean = True)
        RunSchedulerOnBcpStandIn(
            Sub(port, form)
                Using server As New Braretix.Network.Data.Bacnet.BacnetObjectServer() With {.AutoLoadNetworkTree = True}
                    server.Open(New System.Net.IPEndPoint(System.Net.IPAddress.Loopback, port), "admin", "admin")
                    Dim app = Braretix.Scheduler.SchedulerApplication.Instance
                    Dim controller = server.Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1")
                    If connect Then
                        app.ConnectToDevice(controller, False, False, False)
                        Windows.Forms.Application.DoEvents()
                    End If
                    test(app, controller)
                End Using
            End Sub)
    End Sub
End Module

''' <summary>What the program's parts write outside a test's own folders, held: written into a folder of the test's own, or put back after.</summary>
Public Module HeldWrites
    ''' <summary>
    ''' Runs the action with the LON device templates a LonWorks AX connection discovers (028 saves them beside the program, in
    ''' Templates\Lon\Discovered, where GFX's LON start registers them from) saved into a temporary folder, removed after.
    ''' </summary>
    Public Sub WithDiscoveredTemplatesHeld(action As Action)
        Dim folder = GetType(Braretix.Network.Data.Lon.LonXmlDeviceTemplateManager).GetField("_NewTemplatesFolderName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim before = CStr(folder.GetValue(Nothing))
        Using discovered As New TempFolder()
            Braretix.Network.Data.Lon.LonXmlDeviceTemplateManager.SetFolderForNewTemplateFiles(discovered.Path)
            Try
                action()
            Finally
                Braretix.Network.Data.Lon.LonXmlDeviceTemplateManager.SetFolderForNewTemplateFiles(before)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Runs the action and puts GFX's trend log settings back as they were: its trend log windows keep them for the machine, in
    ''' TrendLogMonitorConfig.xml under CommonApplicationData\company\product (Mono: /usr/share/Generic Vendor/GPL Designer).
    ''' </summary>
    Public Sub WithTrendLogSettingsHeld(action As Action)
        Dim settings = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), Braretix.Gpl.Info.Odm.OdmInfo.CompanyName, Braretix.Gpl.Info.Odm.OdmInfo.ProductName, "TrendLogMonitorConfig.xml")
        Dim before As Byte() = If(File.Exists(settings), File.ReadAllBytes(settings), Nothing)
        Try
            action()
        Finally
            If before IsNot Nothing Then
                File.WriteAllBytes(settings, before)
            ElseIf File.Exists(settings) Then
                File.Delete(settings)
            End If
        End Try
    End Sub
End Module
