' Holds the address, port, user name and password typed for one server kind, and turns them into
' the startup parameters of that kind's plug-in starter; the subclass supplies the kind, its label
' and its settings name. The connection manager calls Initialize once, LoadSettings before each
' dialog, Activate when shown and Connect to connect, and SaveSettings runs when the application
' stops.
Imports Braretix.Network.Data

''' <summary>
''' The parameters shared by the servers reached at an address and port with a user name and a
''' password. The password is never saved.
''' </summary>
Public MustInherit Class EndPointConnectionHandler
    Implements IDirectConnectionHandler

    ''' <summary>
    ''' Set by the first LoadSettings that finds saved settings. Later loads are then skipped, so
    ''' values typed during the session survive reopening the dialog, and Activate uses it to pick
    ''' the field to focus.
    ''' </summary>
    Private m_SettingsLoaded As Boolean

    Public MustOverride ReadOnly Property DisplayName As String Implements IDirectConnectionHandler.DisplayName

    Public MustOverride ReadOnly Property StartupType As String Implements IDirectConnectionHandler.StartupType

    ''' <summary>
    ''' The name the handler's settings are saved under.
    ''' </summary>
    Protected MustOverride ReadOnly Property SettingsName As String

    Public ReadOnly Property ParametersControl As Control Implements IDirectConnectionHandler.ParametersControl
        Get
            ' The handler is itself the parameters control, so the dialog hosts this instance
            ' directly.
            Return Me
        End Get
    End Property

    Private Event ConnectionHandlerSizeChanged As IDirectConnectionHandler.ConnectionHandlerSizeChangedEventHandler _
        Implements IDirectConnectionHandler.ConnectionHandlerSizeChanged

    ''' <summary>
    ''' Starts the handler's plug-in starter with the typed parameters.
    ''' </summary>
    Public Function Connect(runtimeManager As ApplicationRuntimeManager) As IObjectServer Implements IDirectConnectionHandler.Connect
        Dim starter As PluginStarter = PluginStartupManager.GetPluginStarter(StartupType, runtimeManager)

        ' The keys match what ReadStartupParameters builds from a file or the command line, so the
        ' starter gets the same dictionary either way. Address "host" and port "4911" give
        ' serverendpoint "host:4911", and autoloadnetworktree is "True" or "False".
        Dim connectionSettings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        connectionSettings.Add(ApplicationRuntimeManager.StartupTypeParameter, StartupType)
        connectionSettings.Add("serverendpoint", Me.txtAddress.Text.Trim & ":" & Me.txtPort.Text.Trim)
        connectionSettings.Add("autoloadnetworktree", runtimeManager.SupportsNetworkBrowsing.ToString())
        connectionSettings.Add("username", Me.txtUsername.Text.Trim)
        connectionSettings.Add("password", Me.txtPassword.Text.Trim)

        ' A failing Start is not caught here, so its exception passes out of Connect to the
        ' caller.
        starter.Start(connectionSettings)

        Return starter.ConnectionContext.Server
    End Function

    Public Sub Activate() Implements IDirectConnectionHandler.Activate
        ' With the saved address, port and user name already filled in, only the password is left
        ' to type.
        If m_SettingsLoaded Then
            Me.txtPassword.Focus()
        Else
            Me.txtAddress.Focus()
            Me.txtAddress.SelectAll()
        End If
    End Sub

    Private Sub Initialize() Implements IDirectConnectionHandler.Initialize
    End Sub

    Private Sub SaveSettings(settings As ServerConnectionSettingsSection) Implements IDirectConnectionHandler.SaveSettings
        Dim handlerSettings As New HandlerParametersConfigurationElement(SettingsName)

        settings.HandlerSettings.Add(handlerSettings)

        handlerSettings.Settings.Add("serverAddress", Me.txtAddress.Text)
        handlerSettings.Settings.Add("serverPort", Me.txtPort.Text)
        handlerSettings.Settings.Add("username", Me.txtUsername.Text)
    End Sub

    Private Sub LoadSettings(settings As ServerConnectionSettingsSection) Implements IDirectConnectionHandler.LoadSettings
        If m_SettingsLoaded Then Return

        Dim handlerSettings As HandlerParametersConfigurationElement = settings.HandlerSettings.Item(SettingsName)
        If handlerSettings Is Nothing Then Return

        If handlerSettings.Settings.Item("serverAddress") IsNot Nothing Then
            Me.txtAddress.Text = handlerSettings.Settings.Item("serverAddress").Value
        End If

        If handlerSettings.Settings.Item("serverPort") IsNot Nothing Then
            Me.txtPort.Text = handlerSettings.Settings.Item("serverPort").Value
        End If

        If handlerSettings.Settings.Item("username") IsNot Nothing Then
            Me.txtUsername.Text = handlerSettings.Settings.Item("username").Value
        End If

        m_SettingsLoaded = True
    End Sub

End Class
