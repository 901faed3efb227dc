Imports System.Reflection
Imports System.Reflection.Emit
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Plugin

''' <summary>
''' GFX (038) connects to the LNS stand-in (stubs/LNS) as its "LNS" server type (019) does, and to the BCP stand-in's LON
''' station (stubs/BcpServer) as its "LonWorks AX" server type does, and lists the network's devices in its network explorer.
''' </summary>
Public Class LonConnectionTests

    <Fact>
    Public Sub GfxOpensTheLnsNetworkAndListsItsDevices()
        Dim devices = ConnectAndList(
            Function()
                Dim handler As New LnsConnectionHandler()
                CType(handler, IDirectConnectionHandler).Initialize()
                handler.Controls.Find("cbNetwork", True).Single().Text = "StandInNetwork"
                Return handler
            End Function)
        Assert.Equal({"Controller1", "Controller2"}, devices.OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub GfxOpensTheLonAXStationAndListsItsDevices()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port, "LonStandIn.xml")
        Try
            Dim devices = ConnectAndList(
                ShortStackPidLoopTests.LonWorksAX(port))
            Assert.Equal({"Controller1", "Controller2"}, devices.OrderBy(Function(n) n))
        Finally
            standIn.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' GFX started as its start does; the handler made by <paramref name="fill"/> (as the server connection dialog fills it)
    ''' connects, and the names of the devices the network explorer lists are returned.
    ''' </summary>
    Private Shared Function ConnectAndList(fill As Func(Of IDirectConnectionHandler)) As List(Of String)
        GiveTheDomainAProgram()
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim server As IObjectServer = Nothing
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        starterTypes.Clear() ' GFX's own plug-in starters only, as GFX's start registers them
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim windows = connected.GetValue(runtime)
        connected.SetValue(runtime, Nothing) ' no GFX main window listens in this test
        Try
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            Using handler = CType(fill(), IDisposable), explorer As New NetworkExplorer()
                server = CType(handler, IDirectConnectionHandler).Connect(runtime)
                explorer.RootObject = server
                explorer.LoadTreeView()
                Return explorer.GetAllEntitiesOfType(Of IDevice)(server).Select(Function(d) d.Name).ToList()
            End Using
        Finally
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
            server?.CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' xunit runs the tests in an application domain of its own, started by no program; the LON starter's plug-in info takes
    ''' the version of the program (as GFX's exe is in GFX): an empty program is run in the domain once, as a start does.
    ''' </summary>
    Private Shared Sub GiveTheDomainAProgram()
        ' GFX's Config files stay those beside the tests (the model takes their folder from the program's, the one made here),
        ' the general enumerations' among them.
        Braretix.Gpl.Model.GeneralSettings.ConfigurationFilesBaseDirectory = Path.Combine(ProgramRun.Beside(""), "Config")
        Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager.GeneralEnumerationBaseDirectory = Path.Combine(ProgramRun.Beside(""), "Config")
        If Assembly.GetEntryAssembly() IsNot Nothing Then Return
        Dim folder As New TempFolder() ' kept: the domain holds the program
        Dim builder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("Program"), AssemblyBuilderAccess.Save, folder.Path)
        Dim type = builder.DefineDynamicModule("Program", "Program.exe").DefineType("Program")
        Dim main = type.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static)
        main.GetILGenerator().Emit(OpCodes.Ret)
        type.CreateType()
        builder.SetEntryPoint(main)
        builder.Save("Program.exe")
        AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(folder.Path, "Program.exe"))
    End Sub

End Class
