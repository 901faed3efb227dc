' Represents a folder of BACnet devices in the network object tree. It is built either from a
' server node-info response or from an XML network-tree node. Both construction paths store the
' server handle and then create two sub-collections, sub-folders and devices, whose loaders search
' the server for children whose parent handle is this folder's handle. GetDeviceFromInstanceNumber
' walks that tree recursively. The database access methods read and write values on the server
' object that the handle identifies, through the owning BacnetObjectServer's communication
' manager.
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports System.Xml

Public Class BacnetDeviceFolder
    Inherits DeviceFolder
    Private _Name As String
    Private _Handle As String
    Private _DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)
    Private _Devices As GenericNetworkObjectCollection(Of Device)

    Public Overloads Overrides Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public ReadOnly Property Handle() As String
        Get
            Return _Handle
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property QueryPath() As String
        Get
            ' A folder with no owner has no query path. With an owner, the path appends one
            ' DeviceFolders segment: owner path "Networks:ProgrammaticName="N"" gives
            ' "Networks:ProgrammaticName="N"/DeviceFolders:ProgrammaticName="F"". An empty owner
            ' path leaves a leading slash, which TrimStart removes.
            If Owner Is Nothing Then Return String.Empty
            Return (Owner.QueryPath & "/DeviceFolders:ProgrammaticName=""" & ProgrammaticName & """").TrimStart("/"c)
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property Devices() As GenericNetworkObjectCollection(Of Device)
        Get
            Return _Devices
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property DeviceFolders() As GenericNetworkObjectCollection(Of DeviceFolder)
        Get
            Return _DeviceFolders
        End Get
    End Property

    Public Sub New(owner As IDeviceFolderContainer, handle As String)
        Me.New(owner, handle, Nothing)
    End Sub
    Public Sub New(owner As IDeviceFolderContainer, handle As String, nodeInfo As Database.GetNodeInfoSuccessResponse)
        MyBase.New(owner)
        ' The handle is assigned before the collection setup below because both loaders are
        ' constructed with this value as the parent they search under. If it were assigned later,
        ' they would get Nothing, build no where clause and return every folder or device on the
        ' server.
        _Handle = handle
        ' Without node info the name stays Nothing until the Name setter is used.
        If nodeInfo IsNot Nothing Then _Name = nodeInfo.ObjectName

        'Device folders
        _DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "Device Folders", New BacnetHandledObjectCollectionLoader("BacnetDeviceFolder", GetType(BacnetDeviceFolder), _Handle))
        AddSubObjectCollection(_DeviceFolders)

        'Devices
        _Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", New BacnetHandledObjectCollectionLoader("BacnetDevice", GetType(BacnetDevice), _Handle))
        AddSubObjectCollection(_Devices)
    End Sub

    Public Sub New(owner As IDeviceFolderContainer, xmlNode As XmlNode)
        MyBase.New(owner)
        Dim attributeName As String

        ' Attribute names are the descriptions of NetworkTreeBuildOptions members, so the XML must
        ' use those descriptions as attribute names.
        attributeName = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Handle)
        ' A missing handle attribute gives an empty string, which the loaders below treat the same
        ' as having no parent filter.
        _Handle = XmlTools.GetAttributeValue(attributeName, xmlNode, String.Empty)

        attributeName = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Name)
        _Name = XmlTools.GetAttributeValue(attributeName, xmlNode, String.Empty)

        'Device folders
        _DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "Device Folders", New BacnetHandledObjectCollectionLoader("BacnetDeviceFolder", GetType(BacnetDeviceFolder), _Handle))
        AddSubObjectCollection(_DeviceFolders)

        'Devices
        _Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", New BacnetHandledObjectCollectionLoader("BacnetDevice", GetType(BacnetDevice), _Handle))
        AddSubObjectCollection(_Devices)
    End Sub

    ''' <summary>
    ''' Depth-first search where devices directly in this folder are checked before any sub-folder
    ''' and the first match wins. If two devices share an instance number, the one nearer this
    ''' folder is returned. Returns Nothing when nothing in the subtree matches.
    ''' </summary>
    Public Function GetDeviceFromInstanceNumber(instanceNumber As UInteger) As BacnetDevice
        'Check the devices first
        For Each device As BacnetDevice In Devices
            If device.DeviceInstance = instanceNumber Then Return device
        Next

        'Then see if it's not in a subfolder
        For Each folder As BacnetDeviceFolder In DeviceFolders
            Dim device As BacnetDevice = folder.GetDeviceFromInstanceNumber(instanceNumber)
            If device IsNot Nothing Then Return device
        Next

        Return Nothing
    End Function

#Region " Database access "
    ''' <summary>
    ''' Sends a GetObjectValue request for a path relative to the server object identified by this
    ''' folder's handle, and returns the value string. The response is cast directly to the success
    ''' type, so a reply of another type raises InvalidCastException.
    ''' </summary>
    Public Function GetDatabaseObjectValue(objectPath As String) As String
        Dim request As New Database.GetObjectValueRequest()
        request.ObjectHandle = Handle
        request.ObjectPath = objectPath
        Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
        transaction.Execute()
        Dim response As Database.GetObjectValueSuccessResponse = DirectCast(transaction.ResponseObject, Database.GetObjectValueSuccessResponse)
        Return response.Value
    End Function

    ''' <summary>
    ''' Writes a value string at a path under this folder's server object; the caller gets no
    ''' indication of the transaction outcome.
    ''' </summary>
    Public Sub SetDatabaseObjectValue(objectPath As String, value As String)
        Dim request As New Database.SetObjectValueRequest()
        request.ObjectHandle = Handle
        request.ObjectPath = objectPath
        request.Value = value
        Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
        transaction.Execute()
    End Sub
#End Region

End Class
