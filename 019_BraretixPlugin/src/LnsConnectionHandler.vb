' Offers the networks of the local LNS server in a combo box, and connects by starting the plug-in
' starter of the "lns" startup type with the chosen network name. Its settings keep only that
' name, under the fixed name "Lns".
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.Lns

''' <summary>
''' Connects to a network of the local LNS server.
''' </summary>
Public Class LnsConnectionHandler
    Implements IDirectConnectionHandler

    Public ReadOnly Property DisplayName As String Implements IDirectConnectionHandler.DisplayName
        Get
            Return "LNS"
        End Get
    End Property

    Public ReadOnly Property ParametersControl As Control Implements IDirectConnectionHandler.ParametersControl
        Get
            ' The handler itself is the control the dialog shows.
            Return Me
        End Get
    End Property

    Public ReadOnly Property StartupType As String Implements IDirectConnectionHandler.StartupType
        Get
            Return "lns"
        End Get
    End Property

    Private Event ConnectionHandlerSizeChanged As IDirectConnectionHandler.ConnectionHandlerSizeChangedEventHandler _
        Implements IDirectConnectionHandler.ConnectionHandlerSizeChanged

    Public Function Connect(runtimeManager As ApplicationRuntimeManager) As IObjectServer Implements IDirectConnectionHandler.Connect
        Dim starter As PluginStarter = PluginStartupManager.GetPluginStarter(StartupType, runtimeManager)

        Dim connectionSettings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        connectionSettings.Add(ApplicationRuntimeManager.StartupTypeParameter, StartupType)
        ' The combo box text is passed, so a name typed by hand is sent as it is, even when it is
        ' not in the list.
        connectionSettings.Add("network", Me.cbNetwork.Text)

        starter.Start(connectionSettings)

        Return starter.ConnectionContext.Server
    End Function

    Public Sub Activate() Implements IDirectConnectionHandler.Activate
        Me.cbNetwork.Focus()
    End Sub

    ''' <summary>
    ''' Lists the networks of the LNS server. Without LNS the list stays empty.
    ''' </summary>
    Private Sub Initialize() Implements IDirectConnectionHandler.Initialize
        If Not LnsObjectServer.IsLnsInstalled() Then Return

        ' Opens the shared server instance before reading its networks; each network's name
        ' becomes one list item.
        LnsObjectServer.Instance.Open()
        For Each network As INetworkObject In LnsObjectServer.Instance.Networks
            Me.cbNetwork.Items.Add(network.Name)
        Next
    End Sub

    Private Sub SaveSettings(settings As ServerConnectionSettingsSection) Implements IDirectConnectionHandler.SaveSettings
        Dim lnsHandlerSettings As New HandlerParametersConfigurationElement("Lns")

        settings.HandlerSettings.Add(lnsHandlerSettings)

        lnsHandlerSettings.Settings.Add("network", Me.cbNetwork.Text)
    End Sub

    ''' <summary>
    ''' There is no loaded flag here, unlike the end point handler, so each dialog opening puts the
    ''' saved network name back into the combo box, replacing any name chosen earlier in the
    ''' session.
    ''' </summary>
    Private Sub LoadSettings(settings As ServerConnectionSettingsSection) Implements IDirectConnectionHandler.LoadSettings
        Dim lnsHandlerSettings As HandlerParametersConfigurationElement = settings.HandlerSettings.Item("Lns")

        ' The handler element or its network entry may be missing, as on the first run; the combo
        ' box then keeps its text.
        If lnsHandlerSettings IsNot Nothing AndAlso lnsHandlerSettings.Settings.Item("network") IsNot Nothing Then
            Me.cbNetwork.Text = lnsHandlerSettings.Settings.Item("network").Value
        End If
    End Sub

End Class
