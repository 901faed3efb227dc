' Checks how the application runtime picks a plug-in starter from a parameters file and the
' command line. StartWith registers two recording starters, writes the given lines to a parameters
' file in a temporary folder and runs a runtime manager pointed at that file. The chosen starter
' keeps the parameters it was handed, so each test reads them back through manager.PluginStarter.
Imports Braretix.Plugin
Imports System.Windows.Forms

''' <summary>The start layer (019): which plug-in starter the startup parameters pick.</summary>
Public Class PluginStartupTests

    ''' <summary>
    ''' Keeps the parameters passed to CreateConnectionContext so a test can see what the runtime
    ''' merged, and returns a context built from Nothing, so no connection is made.
    ''' </summary>
    <PluginStartupType("bcsv3")>
    Public Class RecordingBacnetStarter
        Inherits PluginStarter
        Public Property Parameters As Dictionary(Of String, String)
        Protected Overrides Function CreateConnectionContext(parameters As Dictionary(Of String, String)) As ConnectionContext
            Me.Parameters = parameters
            Return New ConnectionContext(Nothing, Nothing, Nothing)
        End Function
    End Class

    ''' <summary>
    ''' Two attributes map both startup types to this starter. The command-line test passes "LNS" in
    ''' upper case and still expects this type.
    ''' </summary>
    <PluginStartupType("lonax"), PluginStartupType("lns")>
    Public Class RecordingLonStarter
        Inherits RecordingBacnetStarter
    End Class

    ''' <summary>
    ''' A runtime manager reduced for tests: it shows no startup message, creates no main form,
    ''' reads the test's parameters file, and Start exposes the protected StartPluginStarter.
    ''' </summary>
    Private Class TestRuntimeManager
        Inherits ApplicationRuntimeManager
        Private ReadOnly m_ParametersFile As String
        Public Sub New(parametersFile As String)
            m_ParametersFile = parametersFile
        End Sub
        Protected Overrides ReadOnly Property DisplayMessageDuringStartup As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property ExternalParametersFileName As String
            Get
                Return m_ParametersFile
            End Get
        End Property
        Protected Overrides Function CreateMainForm() As Form
            Return Nothing
        End Function
        Public Sub Start(ParamArray commandLine As String())
            StartPluginStarter(commandLine)
        End Sub
    End Class

    ''' <summary>
    ''' The manager is returned after the Using block has deleted the temporary folder, so the file
    ''' must already have been read during Start.
    ''' </summary>
    Private Shared Function StartWith(fileLines As String(), ParamArray commandLine As String()) As ApplicationRuntimeManager
        PluginStartupManager.RegisterStarterType(GetType(RecordingBacnetStarter))
        PluginStartupManager.RegisterStarterType(GetType(RecordingLonStarter))
        Using folder As New TempFolder()
            Dim parametersFile As String = Path.Combine(folder.Path, "GfxStartupInfo.txt")
            File.WriteAllLines(parametersFile, fileLines)
            Dim manager As New TestRuntimeManager(parametersFile)
            manager.Start(commandLine)
            Return manager
        End Using
    End Function

    <Fact>
    Public Sub TheCommandLineOverridesTheParametersFileInPickingTheStarter()
        ' The file names bcsv3, but the command line's -startuptype=LNS wins. The padded
        ' "serverendpoint = ..." line is expected back under "ServerEndPoint" without its spaces,
        ' and the line without "=" is dropped.
        Dim manager = StartWith({"startuptype=bcsv3", "serverendpoint = 127.0.0.1:1931", "not a parameter"},
                                "Braretix.Gpl.UI.exe", "-startuptype=LNS", "/network=Net1")

        Dim starter = Assert.IsType(Of RecordingLonStarter)(manager.PluginStarter)
        ' The starter's ConnectionContext is the same object that the manager's PluginStarter
        ' exposes.
        Assert.Same(starter.ConnectionContext, manager.PluginStarter.ConnectionContext)
        Assert.Equal("Net1", starter.Parameters("network"))
        Assert.Equal("127.0.0.1:1931", starter.Parameters("ServerEndPoint"))
        Assert.False(starter.Parameters.ContainsKey("not a parameter"))
    End Sub

    <Fact>
    Public Sub TheParametersFileAlonePicksTheStarterOfItsStartupType()
        Dim manager = StartWith({"startuptype=bcsv3", "devicehandle=h1"}, "Braretix.Gpl.UI.exe")

        Dim starter = Assert.IsType(Of RecordingBacnetStarter)(manager.PluginStarter)
        Assert.Equal("h1", starter.Parameters("devicehandle"))
    End Sub

    <Fact>
    Public Sub AnUnknownStartupTypeLeavesTheApplicationWithoutStarter()
        Dim manager = StartWith({"startuptype=unknown"}, "Braretix.Gpl.UI.exe")

        ' When no registered starter matches the startup type, PluginStarter stays Nothing rather
        ' than throwing.
        Assert.Null(manager.PluginStarter)
    End Sub

End Class
