Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Plugin

''' <summary>
''' GFX's main window (038) connected over REST to the device emulator (017): the emulator's IP device gets its IP platform
''' and 039's UI platform, and GFX sends its IP project's compiled code (033) to the device; the emulator holds it as the
''' program file its stack engine loads.
''' </summary>
Public Class GfxRestSendTests

    <Fact>
    Public Sub SendToDeviceWritesTheProgramIntoTheEmulator()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim exe = ProgramRun.Beside("BraretixEmulatorDeviceRunner.exe")
        Dim emulator = Process.Start(New ProcessStartInfo("mono", """" & exe & """ -m Emulator -a 127.0.0.1 -p " & port) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .WorkingDirectory = Path.GetDirectoryName(exe)})
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        starterTypes.Clear()
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim windows = connected.GetValue(runtime)
        Dim url = "http://127.0.0.1:" & port & "/api/rest"
        Try
            Using client As New WebClient()
                Dim until = DateTime.Now.AddSeconds(60)
                Do
                    Try
                        client.DownloadString(url)
                        Exit Do
                    Catch ex As WebException When ex.Response Is Nothing AndAlso DateTime.Now < until
                        Threading.Thread.Sleep(500)
                    End Try
                Loop
            End Using
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            connected.SetValue(runtime, Nothing) ' only this test's window hears of the connection
            Using handler As New RestConnectionHandler(), main As New Forms.Main(), guard As New Timer() With {.Interval = 3000}
                ' A dialog the window opens (a prompt, an error message) is closed and named so the test fails instead of hanging.
                Dim dialogs As New List(Of String)
                AddHandler guard.Tick, Sub()
                                           For Each dialog In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).ToList()
                                               dialogs.Add(dialog.Text)
                                               dialog.Close()
                                           Next
                                       End Sub
                guard.Start()
                main.Show()
                Application.DoEvents()
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                Dim server = handler.Connect(runtime)
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
                Assert.IsType(Of IPPlatform)(app.DevicePlatform)
                Assert.IsType(Of IPUIPlatform)(app.UIPlatform)
                ' The program: a constant into an analog value object.
                Dim sheet = app.ProjectManager.Project.Documents.OfType(Of Braretix.Gpl.Model.DrawingDocument)().First()
                Dim constant As New Braretix.Gpl.Model.Shapes.Blocks.InternalConstantNumeric(21.5)
                Dim analogValue As New Braretix.Gpl.Model.Shapes.Blocks.IP.BacnetIPAnalogValue()
                sheet.Shapes.Add(constant)
                sheet.Shapes.Add(analogValue)
                Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(constant.OutputPorts(0), analogValue.InputPorts("Input"))

                Using client As New WebClient() With {.Credentials = New NetworkCredential("admin", "admin")}
                    Try
                        client.UploadData(url & "/v1/files/bacnet/configuration/programs/program1.bin", "DELETE", New Byte() {}) ' an earlier run's program
                    Catch ex As WebException
                    End Try
                    Dim sent = app.CompileProject(True, True, True)
                    Application.DoEvents()

                    Assert.Empty(dialogs)
                    Assert.True(sent, String.Join(Environment.NewLine, app.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.ToString())))
                    Dim program = client.DownloadData(url & "/v1/files/bacnet/configuration/programs/program1.bin")
                    Assert.Contains(BitConverter.ToString(BitConverter.GetBytes(21.5F)), BitConverter.ToString(program)) ' the constant's push
                End Using
                app.ConnectToDevice(Nothing, False, False, False) ' the device is left for other GFX processes
                server.CloseConnection()
            End Using
        Finally
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
            emulator.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub AnIPResourceFileIsWrittenUnderItsConfigurationElement()
        ' The resource files sent with the program: the XML attribute provider's collection takes XML attributes only.
        Dim attributes = New Braretix.Gpl.Model.Configuration.IP.IPResourceXmlAttributeProvider().ProvideTypeAttributes(GetType(Braretix.Gpl.Model.Configuration.IP.BacnetIPAnalogValueResource))
        Assert.Equal("Configuration", CType(attributes.GetAttribute(GetType(Braretix.Shared.Properties.DefaultXmlElementPathAttribute)), Braretix.Shared.Properties.DefaultXmlElementPathAttribute).Path)
    End Sub

End Class
