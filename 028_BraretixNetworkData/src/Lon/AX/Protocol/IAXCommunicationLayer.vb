' Defines the calls an AX object server makes over its link to the supervisory server. A
' connection is opened either with an authentication code or with a username and password,
' optionally with tunnel end points, and a loss of connection is reported as an event. The other
' members carry configuration properties, network variables, bindings, device operations, database
' files and FTP transfers, and report which server features are supported.
Imports System.Net
Imports Braretix.Network.Data.BcpProtocol
Imports Braretix.Network.Data.Roles

Namespace Lon.AX.Protocol

    ''' <summary>
    ''' What an AX object server asks of its link to the supervisory server. Implemented by the
    ''' protocol v2 CommunicationManager and the BCP v3 LonBcpCommunicationManager.
    ''' </summary>
    Public Interface IAXCommunicationLayer
        Inherits IConnection

        Event ConnectionLost(sender As Object, e As EventArgs)

        ''' <summary>
        ''' This is the authentication-code form; the next overload adds a list of tunnel end
        ''' points, and the username and password pair follows the same two-overload pattern.
        ''' </summary>
        Sub OpenConnection(serverEndPoint As IPEndPoint, authenticationCode As String)
        Sub OpenConnection(serverEndPoint As IPEndPoint, authenticationCode As String, tunnelsInfo As List(Of BcpTunnelEndPointInfo))
        Sub OpenConnection(serverEndPoint As IPEndPoint, username As String, password As String)
        Sub OpenConnection(serverEndPoint As IPEndPoint, username As String, password As String, tunnelsInfo As List(Of BcpTunnelEndPointInfo))
        Sub CloseConnection()
        Function IsConnected() As Boolean

        ''' <summary>
        ''' The tree starting at startPointHandle comes back as one string, which the caller must
        ''' interpret.
        ''' </summary>
        Function GetNetworkTree(startPointHandle As String, options As NetworkTreeBuildOptions) As String

        ''' <summary>
        ''' The value comes back as raw bytes, which the caller decodes; forceReadFromDevice is
        ''' chosen on each call.
        ''' </summary>
        Function ReadConfigurationPropertyElementValue(element As AXConfigurationPropertyElement, forceReadFromDevice As Boolean) As Byte()
        ''' <summary>
        ''' In this batch form each value is keyed by the element it was read for, so callers look
        ''' results up by element rather than by list position.
        ''' </summary>
        Function ReadConfigurationPropertyElementsValue(elements As List(Of AXConfigurationPropertyElement), forceReadFromDevice As Boolean) As Dictionary(Of AXConfigurationPropertyElement, Byte())
        Sub WriteConfigurationPropertyElementValue(element As AXConfigurationPropertyElement)
        Sub WriteConfigurationPropertyElementsValue(elements As List(Of AXConfigurationPropertyElement))
        Sub RefreshDeviceConfigurationProperties(device As AXDevice)

        Function GetNetworkVariableValue(variable As AXNetworkVariable) As Byte()
        Sub SetNetworkVariableValue(variable As AXNetworkVariable, rawValue As Byte())
        Sub ChangeNetworkVariableType(variable As AXNetworkVariable, newType As TypeFormatInfo)
        Function GetNetworkVariableInfo(variable As AXNetworkVariable) As NetworkVariableInfo
        Function GetNetworkVariableHubList(variable As AXNetworkVariable, allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
        Function GetNetworkVariableTargetList(variable As AXNetworkVariable, allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
        ''' <summary>
        ''' Binding changes go in as one collection of actions, so several can be applied in a
        ''' single call.
        ''' </summary>
        Sub ModifyNetworkVariableBindings(actions As ICollection(Of NetworkVariableBindingAction))

        Function GetDeviceState(device As AXDevice) As DeviceState
        Function SendDeviceMessage(device As AXDevice, message As ExplicitMessage) As ExplicitMessage
        Function CreateMessageTagMonitor(device As AXDevice, messageTagName As String, messageCode As Integer) As MessageTagMonitor
        Sub CommissionDevice(device As AXDevice, neuronId As String, programId As ProgramIdInfo)
        Sub RenameSlot(device As AXDevice, programmaticName As String, displayName As String)
        Sub RenameNetworkVariableSlot(networkVariable As AXNetworkVariable, displayName As String)
        Sub LoadDeviceContentsFromServer(device As AXDevice)

        Function ReadDatabaseFile(databaseFile As AXDatabaseFile) As Byte()
        Sub WriteDatabaseFile(databaseFile As AXDatabaseFile, data As Byte())
        Sub LoadDatabaseFileList(owner As IDatabaseFileContainer)
        Sub RemoveDatabaseFile(owner As IDatabaseFileContainer, filename As String)
        ''' <summary>
        ''' Gives the largest allowed database file size, so a writer can check its data against it
        ''' before calling WriteDatabaseFile.
        ''' </summary>
        Function GetMaximumDatabaseFileSize() As Integer

        Sub WriteFtpDataToDevice(device As AXDevice, transfer As FileTransfer)
        Sub ReadFtpDataFromDevice(device As AXDevice, transfer As FileTransfer)

        ''' <summary>
        ''' Features are checked one at a time through ServerFeature; custom properties have their
        ''' own check, which comes before their getter and setter below.
        ''' </summary>
        Function IsServerFeatureSupported(feature As ServerFeature) As Boolean
        Function IsCustomPropertiesSupported() As Boolean
        Function GetCustomPropertyValue(device As AXDevice, name As String) As String
        Sub SetCustomPropertyValue(device As AXDevice, name As String, value As String)

    End Interface

End Namespace
