Imports System.IO
Imports Braretix.Shared.Runtime

''' <summary>
''' Starts an application: reads the startup parameters that a launcher leaves in the external
''' parameters file and on the command line, picks the plug-in starter they name, shows the splash
''' screen and the disclaimer, runs the main form and cleans up when it closes.
''' </summary>
Public MustInherit Class ApplicationRuntimeManager

#Region "Constants"
    ''' <summary>
    ''' The parameter naming the plug-in starter, for example "startuptype=bcsv3".
    ''' </summary>
    Public Const StartupTypeParameter As String = "startuptype"
#End Region

#Region "Member Variables"
    Private m_MainForm As Form
    Private m_PluginStarter As PluginStarter
    Private m_DirectConnectionManager As DirectConnectionManager
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised when a plug-in starter gets connected to an object server after startup, through a
    ''' direct connection.
    ''' </summary>
    Public Event ObjectServerConnected As EventHandler
#End Region

#Region "Properties"
    ''' <summary>
    ''' When True, an error met while starting is shown to the user; otherwise it is only logged.
    ''' </summary>
    Protected Overridable ReadOnly Property DisplayMessageDuringStartup As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsDirectConnection As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property ReleaseMode As ReleaseMode
        Get
            Return ReleaseMode.Release
        End Get
    End Property

    ''' <summary>
    ''' The file of startup parameters, one "name=value" a line, looked up beside the executable
    ''' (a rooted path is used as it is). Nothing when the application reads no such file.
    ''' </summary>
    Public Overridable ReadOnly Property ExternalParametersFileName As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsNetworkBrowsing As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property ServerConnectionHelpFilePath As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property ServerConnectionHelpFileTopicId As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' When True and no plug-in starter is named by the startup parameters, the server connection
    ''' dialog is shown before the main form.
    ''' </summary>
    Public Overridable ReadOnly Property AutoConnectAtStartup As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property ShowSplashScreen As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property MainForm As Form
        Get
            Return m_MainForm
        End Get
    End Property

    ''' <summary>
    ''' The plug-in starter the application was started or connected through; Nothing when not
    ''' connected.
    ''' </summary>
    Public ReadOnly Property PluginStarter As PluginStarter
        Get
            Return m_PluginStarter
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the application does not support direct connections.
    ''' </summary>
    Public ReadOnly Property DirectionConnectionManager As DirectConnectionManager
        Get
            Return m_DirectConnectionManager
        End Get
    End Property
#End Region

#Region "Overridable Steps"
    Protected Overridable Sub SetOdmInformation()
    End Sub

    Protected Overridable Function CreateDisclaimerForm() As Form
        Return New DisclaimerWindow()
    End Function

    Protected Overridable Function CreateSplashScreenForm() As Form
        Return Nothing
    End Function

    Protected MustOverride Function CreateMainForm() As Form

    ''' <summary>
    ''' Runs before the startup parameters are read; plug-in starter types are registered here.
    ''' </summary>
    Protected Overridable Sub OnStartingApplication()
    End Sub

    Protected Overridable Sub OnStoppingApplication()
    End Sub
#End Region

#Region "Methods"
    Public Sub StartApplication()
        Application.EnableVisualStyles()

        SetOdmInformation()

        Dim splashForm As Form = Nothing
        If ShowSplashScreen Then
            splashForm = CreateSplashScreenForm()
            If splashForm IsNot Nothing Then
                splashForm.Show()
                Application.DoEvents()
            End If
        End If

        Try
            OnStartingApplication()

            If SupportsDirectConnection Then
                m_DirectConnectionManager = New DirectConnectionManager(Me)
            End If

            StartPluginStarter(Environment.GetCommandLineArgs())

            ' Pre-release builds run only once the user has accepted the disclaimer.
            If ReleaseMode = ReleaseMode.Alpha OrElse ReleaseMode = ReleaseMode.Beta Then
                Using disclaimerForm As Form = CreateDisclaimerForm()
                    If splashForm IsNot Nothing Then splashForm.Hide()
                    If disclaimerForm.ShowDialog() <> DialogResult.OK Then
                        Return
                    End If
                End Using
            End If

            If m_PluginStarter Is Nothing AndAlso m_DirectConnectionManager IsNot Nothing AndAlso AutoConnectAtStartup Then
                If splashForm IsNot Nothing Then splashForm.Hide()
                m_DirectConnectionManager.ConnectToServer()
            End If

            m_MainForm = CreateMainForm()
        Finally
            If splashForm IsNot Nothing Then
                splashForm.Close()
                splashForm.Dispose()
            End If
        End Try

        Application.Run(m_MainForm)

        StopApplication()
    End Sub

    Private Sub StopApplication()
        OnStoppingApplication()

        If m_PluginStarter IsNot Nothing Then
            m_PluginStarter.Stop()
        End If

        If m_DirectConnectionManager IsNot Nothing Then
            m_DirectConnectionManager.SaveSettings()
        End If
    End Sub

    ''' <summary>
    ''' Reads the startup parameters and, when they name a startup type, starts the plug-in starter
    ''' registered for it. A starter that fails to start is reported and dropped.
    ''' </summary>
    Protected Sub StartPluginStarter(commandLineArgs As String())
        Dim parameters As Dictionary(Of String, String) = ReadStartupParameters(commandLineArgs)

        If Not parameters.ContainsKey(StartupTypeParameter) Then Return

        Try
            Dim starter As PluginStarter = PluginStartupManager.GetPluginStarter(parameters(StartupTypeParameter), Me)
            m_PluginStarter = starter
            starter.Start(parameters)
        Catch ex As Exception
            m_PluginStarter = Nothing
            If DisplayMessageDuringStartup Then
                ErrorManager.LogError(ex, "The application could not connect at startup.")
            Else
                ErrorManager.LogErrorBackgroundOnly(ex, "The application could not connect at startup.")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the "name=value" lines of the external parameters file, then the "name=value"
    ''' arguments of the command line (a leading "-" or "/" is dropped), which win over the file.
    ''' Names ignore case; the first argument, the executable, and lines without "=" are skipped.
    ''' </summary>
    Protected Function ReadStartupParameters(commandLineArgs As String()) As Dictionary(Of String, String)
        Dim parameters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        If Not String.IsNullOrEmpty(ExternalParametersFileName) Then
            Dim filePath As String = Path.Combine(Application.StartupPath, ExternalParametersFileName)
            If File.Exists(filePath) Then
                For Each line As String In File.ReadAllLines(filePath)
                    AddParameter(parameters, line)
                Next
            End If
        End If

        If commandLineArgs IsNot Nothing Then
            For Each argument As String In commandLineArgs.Skip(1)
                AddParameter(parameters, argument.TrimStart("-"c, "/"c))
            Next
        End If

        Return parameters
    End Function

    Private Shared Sub AddParameter(parameters As Dictionary(Of String, String), text As String)
        Dim separatorIndex As Integer = text.IndexOf("="c)
        If separatorIndex <= 0 Then Return

        parameters(text.Substring(0, separatorIndex).Trim()) = text.Substring(separatorIndex + 1).Trim()
    End Sub

    ''' <summary>
    ''' Called by a plug-in starter when it gets its connection context.
    ''' </summary>
    Friend Sub OnPluginStarterConnected(starter As PluginStarter)
        m_PluginStarter = starter
        RaiseEvent ObjectServerConnected(Me, EventArgs.Empty)
    End Sub
#End Region

End Class
