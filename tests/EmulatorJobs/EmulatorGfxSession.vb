Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Plugin

''' <summary>
''' GFX's main window (038) connected over REST, as its connection dialog connects it, to a REST device started for the
''' test: the device emulator (017, model Emulator) or the IP2 stand-in. A dialog the window opens is closed and named.
''' </summary>
Public NotInheritable Class EmulatorGfxSession
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly Url As String
    Public ReadOnly Dialogs As New List(Of String)
    ''' <summary>The device's HOME: it keeps its files, and the devices emulated beside it theirs, under its ~/.config.</summary>
    Public ReadOnly Property Home As String
        Get
            Return m_Home.Path
        End Get
    End Property
    Public App As GplApplication
    Public Main As Forms.Main
    Private ReadOnly m_Device As Process
    Private ReadOnly m_Home As New TempFolder()
    Private m_Handler As RestConnectionHandler
    Private m_Server As Object
    Private ReadOnly m_Guard As New Timer() With {.Interval = 3000}
    Private ReadOnly m_StarterTypes As List(Of Type)
    Private ReadOnly m_StartersBefore As List(Of Type)
    Private ReadOnly m_Connected As FieldInfo
    Private ReadOnly m_Windows As Object
    Private ReadOnly m_Registries As List(Of List(Of Tuple(Of Type, Type)))
    Private ReadOnly m_Registered As List(Of List(Of Tuple(Of Type, Type)))

    ''' <summary>
    ''' Starts the device (exe beside the tests, with its arguments after the port) and connects GFX to it, with the plug-ins
    ''' beside the tests that plugIns matches loaded as GFX loads its Extensions folder.
    ''' </summary>
    Public Sub New(exe As String, arguments As String, Optional plugIns As String = Nothing)
        Port = FreePort()
        Url = "http://127.0.0.1:" & Port & "/api/rest"
        Dim start As New ProcessStartInfo("mono", """" & ProgramRun.Beside(exe) & """ " & String.Format(arguments, Port)) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .WorkingDirectory = Path.GetDirectoryName(ProgramRun.Beside(exe))}
        start.EnvironmentVariables("HOME") = m_Home.Path ' a device of its own: the emulator keeps its files under ~/.config
        m_Device = Process.Start(start)
        Dim runtime = GplApplicationRuntimeManager.Instance
        m_StarterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        m_StartersBefore = m_StarterTypes.ToList()
        m_StarterTypes.Clear()
        m_Connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        m_Windows = m_Connected.GetValue(runtime)
        Using client As New WebClient()
            Dim until = DateTime.Now.AddSeconds(60)
            Do
                Try
                    client.DownloadString(Url)
                    Exit Do
                Catch ex As WebException When ex.Response Is Nothing AndAlso DateTime.Now < until
                    Threading.Thread.Sleep(500)
                End Try
            Loop
        End Using
        GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
        m_Connected.SetValue(runtime, Nothing) ' only this session's window hears of the connection
        m_Handler = New RestConnectionHandler()
        Main = New Forms.Main()
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static
        m_Registries = {GetType(Gpl.Model.Platforms.Platform), GetType(Gpl.UI.UIPlatforms.UIPlatform)}.Select(Function(t) CType(t.GetField("_RegisteredExtensionTypes", Flags).GetValue(Nothing), List(Of Tuple(Of Type, Type)))).ToList()
        m_Registered = m_Registries.Select(Function(r) r.ToList()).ToList()
        Dim seen As New List(Of Form)
        AddHandler m_Guard.Tick, Sub()
                                     ' A window is closed once it was open at the tick before: one the test answers itself (a busy
                                     ' machine may run this tick before the test's) is left to the test.
                                     Dim open = Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).ToList()
                                     For Each dialog In open.Where(Function(f) seen.Contains(f))
                                         Dialogs.Add(dialog.Text)
                                         dialog.Close()
                                     Next
                                     seen = open
                                 End Sub
        m_Guard.Start()
        Main.Show()
        Application.DoEvents()
        If plugIns IsNot Nothing Then
            ' Other tests register these plug-ins too: here only the extension manager's loading registers them.
            m_Registries(0).RemoveAll(Function(e) e.Item1 Is GetType(Gpl.Model.Platforms.IP2.IP2Platform))
            m_Registries(1).RemoveAll(Function(e) e.Item1 Is GetType(Gpl.UI.UIPlatforms.IP2.IP2UIPlatform))
            Dim loaded = Directory.GetFiles(ProgramRun.Beside(""), plugIns).Select(Function(f) Path.GetFileNameWithoutExtension(f)).ToList()
            m_Registries.ForEach(Sub(r) r.RemoveAll(Function(e) loaded.Contains(e.Item2.Assembly.GetName().Name)))
            CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Main), GplApplication).ApplicationExtensionManager.RegisterExtensionsFromFolder(ProgramRun.Beside(""), plugIns)
            Gpl.Model.Platforms.IP2.IP2DeviceTemplateManager.Instance.ReloadTemplates()
            Gpl.Model.Platforms.IP.IPDeviceTemplateManager.Instance.ReloadTemplates()
        End If
        For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", Port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
            m_Handler.Controls.Find(entry(0), True).Single().Text = entry(1)
        Next
        m_Server = m_Handler.Connect(runtime)
        Application.DoEvents()
        App = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Main), GplApplication)
    End Sub

    ''' <summary>A session on the IP2 controller stand-in (stubs/IP2Rest), which keeps its GFX files in the folder given.</summary>
    Public Shared Function OnIP2StandIn(files As TempFolder, Optional plugIns As String = Nothing) As EmulatorGfxSession
        Return New EmulatorGfxSession(Path.Combine("..", "..", "..", "stubs", "IP2Rest", "bin", "Debug", "IP2Rest.exe"), "--port {0} --files """ & files.Path & """", plugIns)
    End Function

    ''' <summary>A client of the device's REST API with the user GFX signs in with.</summary>
    Public Function Client() As WebClient
        Dim signedIn As New WebClient()
        signedIn.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("admin:admin"))
        Return signedIn
    End Function

    ''' <summary>Renames a BACnet object on the device (its path after the REST root) to "Renamed on the controller".</summary>
    Public Sub RenameOnDevice(objectPath As String)
        Using signedIn = Client()
            Dim uri = Url & objectPath
            Dim value = Newtonsoft.Json.Linq.JObject.Parse(signedIn.DownloadString(uri))
            value("object-name") = "Renamed on the controller"
            signedIn.Headers(HttpRequestHeader.ContentType) = "application/json"
            signedIn.UploadString(uri, "PUT", value.ToString())
        End Using
    End Sub

    ''' <summary>Runs the window's message loop until the condition holds or the time is up.</summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim until = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim runtime = GplApplicationRuntimeManager.Instance
        Try
            App?.ConnectToDevice(Nothing, False, False, False)
            m_Server?.CloseConnection()
            Main.Dispose()
            m_Handler.Dispose()
            m_Guard.Dispose()
        Finally
            m_StarterTypes.Clear()
            m_StarterTypes.AddRange(m_StartersBefore)
            For i = 0 To m_Registries.Count - 1
                m_Registries(i).Clear()
                m_Registries(i).AddRange(m_Registered(i))
            Next
            m_Connected.SetValue(runtime, m_Windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
            m_Device.Kill()
            m_Device.WaitForExit()
            m_Home.Dispose()
        End Try
    End Sub

End Class
