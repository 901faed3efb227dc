' A WinForms control that gathers a server address, port, username, password and optional tunnel
' endpoint, saves and restores those values through a configuration section, and opens a BACnet
' object server from them. Initialize records the designed height and selects the first mode. Each
' later change of mode shows or hides the tunnel field, resizes the control and raises the
' size-changed event. Connect turns the field values into a settings dictionary, opens the server,
' and hands the resulting context to the plugin starter. The collection class below keys handler
' settings by name without regard to case, and a repeated name replaces the earlier entry.
Imports Braretix.Network.Data
Imports System.ComponentModel
Imports Braretix.Network.Data.Bacnet
Imports System.Configuration

Public Class BacnetAXConnectionHandler
    Implements IDirectConnectionHandler

    ''' <summary>
    ''' Height with the tunnel field showing, captured in Initialize. Direct mode subtracts that
    ''' field's height and vertical margin: with 200, a 20-pixel field and 3+3 margin, the control
    ''' becomes 174.
    ''' </summary>
    Private FullHeight As Integer
    Private m_PluginStarter As BacnetPluginStarter
    ''' <summary>
    ''' Starts at -1 so the first real selection always passes the guard in the change handler.
    ''' </summary>
    Private m_PreviousSelectionIndex As Integer = -1
    Private m_SettingsLoaded As Boolean

    ''' <summary>
    ''' Values match the combo box item indices, so SelectedIndex is cast straight to this enum.
    ''' </summary>
    Private Enum ConnectionMode
        DirectConnection = 0
        TunneledConnection = 1
    End Enum

    Public ReadOnly Property DisplayName As String Implements IDirectConnectionHandler.DisplayName
        Get
            Return "BACnet AX"
        End Get
    End Property

    Public ReadOnly Property ParametersControl As Control Implements IDirectConnectionHandler.ParametersControl
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property StartupType As String Implements IDirectConnectionHandler.StartupType
        Get
            Return "bcsv3"
        End Get
    End Property

    Private Event ConnectionHandlerSizeChanged As IDirectConnectionHandler.ConnectionHandlerSizeChangedEventHandler _
        Implements IDirectConnectionHandler.ConnectionHandlerSizeChanged

    Private Sub cbConnectionMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbConnectionMode.SelectedIndexChanged

        ' Skips repeated notifications for an unchanged index, avoiding a redundant resize and
        ' size-changed event.
        If m_PreviousSelectionIndex = cbConnectionMode.SelectedIndex Then Return

        m_PreviousSelectionIndex = cbConnectionMode.SelectedIndex

        ' An index of -1 or any value past 1 falls to Case Else, leaving the height alone and
        ' raising no event.
        AdjustHeight(CType(cbConnectionMode.SelectedIndex, ConnectionMode))

    End Sub

    Private Sub AdjustHeight(connectionMode As ConnectionMode)

        Select Case connectionMode

            Case ConnectionMode.DirectConnection
                Me.txtTunnelsEndPoint.Visible = False
                Me.Height = (FullHeight - (Me.txtTunnelsEndPoint.Height + Me.txtTunnelsEndPoint.Margin.Vertical))

            Case ConnectionMode.TunneledConnection
                Me.txtTunnelsEndPoint.Visible = True
                Me.Height = FullHeight

            Case Else
                Return

        End Select

        ' Raised only after one of the two known modes has set the height, so the host can re-lay
        ' out around the new size.
        RaiseEvent ConnectionHandlerSizeChanged(Me, EventArgs.Empty)

    End Sub

    Public Function Connect(runtimeManager As ApplicationRuntimeManager) As Network.Data.IObjectServer Implements IDirectConnectionHandler.Connect
        ' Kept so GetPluginStarter can return the same starter once the connection is made.
        m_PluginStarter = CType(PluginStartupManager.GetPluginStarter(StartupType, runtimeManager), BacnetPluginStarter)

        Dim connectionSettings As New Dictionary(Of String, String)

        ' Address and port are trimmed separately and joined with a colon into one endpoint value.
        connectionSettings.Add("serverendpoint", Me.txtAddress.Text.Trim & ":" & txtPort.Text.Trim)
        ' The Boolean is stored in the string dictionary through implicit conversion, as is the
        ' flag below.
        connectionSettings.Add("autoloadnetworktree", runtimeManager.SupportsNetworkBrowsing)

        connectionSettings.Add("username", Me.txtUsername.Text.Trim)
        connectionSettings.Add("password", Me.txtPassword.Text.Trim)

        connectionSettings.Add("directconnection", True)

        ' Tunnel keys exist only in tunneled mode, and the tunnel credentials are always empty
        ' strings.
        If Me.cbConnectionMode.SelectedIndex = ConnectionMode.TunneledConnection Then
            connectionSettings.Add("tunnels", Me.txtTunnelsEndPoint.Text.Trim)
            connectionSettings.Add("tunnelsusername", String.Empty)
            connectionSettings.Add("tunnelspassword", String.Empty)
        End If

        Dim serverConnectionContext As ConnectionContext = ObjectServerCreator.CreateAndOpenBacnetObjectServer(connectionSettings)

        ' The starter gets the opened context before the server is returned to the caller.
        m_PluginStarter.SetConnectionContext(serverConnectionContext)

        Return serverConnectionContext.Server

    End Function

    Public Sub Activate() Implements IDirectConnectionHandler.Activate

        ' Once saved values have filled the address, focus moves to the password, which is never
        ' saved.
        If m_SettingsLoaded Then
            Me.txtPassword.Focus()
        Else
            Me.txtAddress.Focus()
            Me.txtAddress.SelectAll()
        End If

    End Sub

    Public Function GetPluginStarter() As PluginStarter

        Return m_PluginStarter

    End Function

    Private Sub Initialize() Implements IDirectConnectionHandler.Initialize

        ' Must run before SelectedIndex is set, because that selection fires the handler that
        ' shrinks the control in direct mode.
        FullHeight = Me.Height

        If cbConnectionMode.Items.Count > 0 Then
            cbConnectionMode.SelectedIndex = 0
        End If

    End Sub

    Private Sub SaveSettings(settings As ServerConnectionSettingsSection) Implements IDirectConnectionHandler.SaveSettings

        Dim bacnetAXHandlerSettings As New HandlerParametersConfigurationElement("BacnetAX")

        settings.HandlerSettings.Add(bacnetAXHandlerSettings)

        ' An index other than 0 or 1 writes no connectionMode entry.
        Select Case Me.cbConnectionMode.SelectedIndex

            Case 0 ' Direct connection
                bacnetAXHandlerSettings.Settings.Add("connectionMode", "direct")

            Case 1 ' Tunnel connection
                bacnetAXHandlerSettings.Settings.Add("connectionMode", "tunnel")

        End Select

        bacnetAXHandlerSettings.Settings.Add("serverAddress", Me.txtAddress.Text)
        bacnetAXHandlerSettings.Settings.Add("serverPort", Me.txtPort.Text)

        bacnetAXHandlerSettings.Settings.Add("username", Me.txtUsername.Text)

        ' The tunnel endpoint is saved in both modes so it survives switching back to direct.
        bacnetAXHandlerSettings.Settings.Add("tunnelThrough", Me.txtTunnelsEndPoint.Text)

    End Sub

    Private Sub LoadSettings(settings As ServerConnectionSettingsSection) Implements IDirectConnectionHandler.LoadSettings

        ' Settings are applied at most once per instance, so later calls cannot overwrite what the
        ' user typed.
        If m_SettingsLoaded Then Return

        Dim bacnetAXHandlerSettings As HandlerParametersConfigurationElement = settings.HandlerSettings.Item("BacnetAX")

        If bacnetAXHandlerSettings Is Nothing Then
            Return
        End If

        If bacnetAXHandlerSettings.Settings.Item("connectionMode") IsNot Nothing Then

            ' Lower-casing lets "Direct" or "TUNNEL" match; an unknown value leaves the current
            ' selection unchanged.
            Dim connectionMode As String = bacnetAXHandlerSettings.Settings.Item("connectionMode").Value.ToLower

            Select Case connectionMode

                Case "direct"
                    Me.cbConnectionMode.SelectedIndex = 0

                Case "tunnel"
                    Me.cbConnectionMode.SelectedIndex = 1

            End Select

        End If

        If bacnetAXHandlerSettings.Settings.Item("serverAddress") IsNot Nothing Then
            Me.txtAddress.Text = bacnetAXHandlerSettings.Settings.Item("serverAddress").Value
        End If

        If bacnetAXHandlerSettings.Settings.Item("serverPort") IsNot Nothing Then
            Me.txtPort.Text = bacnetAXHandlerSettings.Settings.Item("serverPort").Value
        End If

        If bacnetAXHandlerSettings.Settings.Item("username") IsNot Nothing Then
            Me.txtUsername.Text = bacnetAXHandlerSettings.Settings.Item("username").Value
        End If

        If bacnetAXHandlerSettings.Settings.Item("tunnelThrough") IsNot Nothing Then
            Me.txtTunnelsEndPoint.Text = bacnetAXHandlerSettings.Settings.Item("tunnelThrough").Value
        End If

        ' Set only when a BacnetAX entry was found, so Activate still focuses the address when
        ' nothing was stored.
        m_SettingsLoaded = True

    End Sub
End Class

''' <summary>
''' A basic map whose entries appear as "handler" elements, keyed by each element's Name.
''' </summary>
<ConfigurationCollection(GetType(HandlerParametersConfigurationElement), AddItemName:="handler", _
         CollectionType:=ConfigurationElementCollectionType.BasicMap)> _
Public Class HandlerParametersConfigurationCollection
    Inherits ConfigurationElementCollection

    Public Sub New()
        ' Ordinal ignore-case comparison makes "bacnetax" and "BacnetAX" the same key.
        MyBase.New(StringComparer.OrdinalIgnoreCase)
    End Sub

    Default Public Shadows ReadOnly Property Item(index As Integer) As HandlerParametersConfigurationElement
        Get
            Return CType(BaseGet(index), HandlerParametersConfigurationElement)
        End Get
    End Property

    Default Public Shadows ReadOnly Property Item(name As String) As HandlerParametersConfigurationElement
        Get
            Return CType(BaseGet(name), HandlerParametersConfigurationElement)
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New HandlerParametersConfigurationElement()
    End Function

    Protected Overrides Function GetElementKey(element As ConfigurationElement) As Object
        Return CType(element, HandlerParametersConfigurationElement).Name
    End Function

    Public Overloads Sub Add(element As HandlerParametersConfigurationElement)

        ' A duplicate name removes the old entry first, and the new one is appended at the end
        ' instead of taking the old position.
        Dim existing As ConfigurationElement = Item(element.Name)
        If existing IsNot Nothing Then
            BaseRemoveAt(BaseIndexOf(existing))
        End If
        MyBase.BaseAdd(element)
    End Sub
End Class
