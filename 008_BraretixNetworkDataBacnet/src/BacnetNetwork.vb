' Represents one BACnet network of a BacnetObjectServer, created from a server node-info response
' or from a network-tree XML node. It owns three sub-collections: device folders and devices,
' filled by searching the server for children of this network's handle, and database files, loaded
' by a file loader keyed on the same handle. Device lookup by instance number checks devices first
' and then folders recursively. The database methods read and write values on this network's
' server object, and the broadcast methods send unconfirmed private transfers through the server's
' communication manager.
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Collections
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Public Class BacnetNetwork
    Inherits Network
    Implements IBacnetDatabaseFileContainer

    Private _Name As String
    Private _Handle As String
    Private _DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)
    Private _Devices As GenericNetworkObjectCollection(Of Device)

    Private _LocalDeviceId As Integer
    Private _NetworkNumbers As Int32()
    Private _DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)

    Public Overloads Overrides Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public ReadOnly Property Handle() As String Implements IBacnetDatabaseFileContainer.Handle
        Get
            Return _Handle
        End Get
    End Property

    ''' <summary>
    ''' The database file container uses the network handle as its directory, so the two values are
    ''' always equal.
    ''' </summary>
    Private ReadOnly Property Directory() As String Implements IBacnetDatabaseFileContainer.Directory
        Get
            Return Me.Handle
        End Get
    End Property

    ''' <summary>
    ''' Stays 0 for networks built from node info; the XML constructor sets it and uses -1 when the
    ''' attribute is missing.
    ''' </summary>
    Public ReadOnly Property LocalDeviceId() As Integer
        Get
            Return _LocalDeviceId
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property QueryPath() As String
        Get
            ' A network with no owner has no query path. Under an owner whose path is empty, the
            ' result is "Networks:ProgrammaticName="N"" once the leading slash is trimmed.
            If Owner Is Nothing Then Return String.Empty
            Return (Owner.QueryPath & "/Networks:ProgrammaticName=""" & ProgrammaticName & """").TrimStart("/"c)
        End Get
    End Property

    ''' <summary>
    ''' Nothing for networks built from node info; the XML constructor always sets an array, which
    ''' may be empty.
    ''' </summary>
    Public ReadOnly Property NetworkNumbers() As Int32()
        Get
            Return _NetworkNumbers
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property Devices() As GenericNetworkObjectCollection(Of Device)
        Get
            Return _Devices
        End Get
    End Property

    Public Overrides ReadOnly Property DeviceFolders() As GenericNetworkObjectCollection(Of DeviceFolder)
        Get
            Return _DeviceFolders
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
        Get
            Return Me._DatabaseFiles
        End Get
    End Property

    Public Sub New(owner As BacnetObjectServer, handle As String)
        Me.New(owner, handle, Nothing)
    End Sub
    Public Sub New(owner As BacnetObjectServer, handle As String, nodeInfo As Database.GetNodeInfoSuccessResponse)
        MyBase.New(owner)
        ' The handle is set before the loaders below, which keep it as their parent filter.
        _Handle = handle
        If nodeInfo IsNot Nothing Then _Name = nodeInfo.ObjectName

        'init entity collections
        _DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "Device Folders", New BacnetHandledObjectCollectionLoader("BacnetDeviceFolder", GetType(BacnetDeviceFolder), _Handle))
        AddSubObjectCollection(_DeviceFolders)


        _Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", New BacnetHandledObjectCollectionLoader("BacnetDevice", GetType(BacnetDevice), _Handle))
        AddSubObjectCollection(_Devices)

        ' Files use their own loader type rather than the handle search used for folders and
        ' devices, but they are keyed on the same handle.
        _DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files", New BacnetDatabaseFilesCollectionLoader(_Handle))
        AddSubObjectCollection(_DatabaseFiles)

    End Sub

    ''' <summary>
    ''' Builds a network from its "Net" node of the network tree. Attribute names are the
    ''' descriptions of NetworkTreeBuildOptions members; the local device's network numbers are
    ''' a comma separated list.
    ''' </summary>
    Public Sub New(owner As BacnetObjectServer, xmlNode As System.Xml.XmlNode)
        Me.New(owner, XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Handle), xmlNode, String.Empty), Nothing)
        _Name = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Name), xmlNode, String.Empty)
        _LocalDeviceId = CInt(XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.LocalDeviceId), xmlNode, -1))

        Dim numbers As String = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.LocalDeviceNetworkNumbers), xmlNode, String.Empty)
        ' Empty items are dropped, so "1,,5" yields {1, 5} and a missing attribute yields an empty
        ' array. Each remaining item goes through CInt, which throws InvalidCastException for text
        ' that is not a number.
        _NetworkNumbers = Array.ConvertAll(numbers.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries), Function(number) CInt(number))
    End Sub

    ''' <summary>
    ''' Same depth-first lookup as in BacnetDeviceFolder: devices directly on the network come
    ''' first, then each folder's subtree in collection order. Returns Nothing when no device
    ''' matches.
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
    ''' Reads a value at a path under this network's server object; the response is cast directly to
    ''' the success type.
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
    ''' Writes a value at a path under this network's server object; the transaction outcome is not
    ''' reported to the caller.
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

    ''' <summary>
    ''' Sends an unconfirmed private transfer to the one-byte MAC address &amp;HFF on the given
    ''' network number; no response is read.
    ''' </summary>
    Public Sub SendLocalBroadcastPrivateMessage(serviceNumber As Integer, data() As Byte, vendorIdentifier As VendorIdentifier, networkNumber As Integer)

        Dim request As New UnconfirmedPrivateTransferRequest()
        request.MacAddress = New Byte() {&HFF}
        request.NetworkNumber = networkNumber
        request.ServiceNumber = serviceNumber
        request.ServiceParameters = data
        request.VendorIdentifier = vendorIdentifier
        Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
        transaction.Execute()
    End Sub

    ''' <summary>
    ''' Differs from the local variant only in fixing the network number at &amp;HFF instead of
    ''' taking it from the caller.
    ''' </summary>
    Public Sub SendGlobalBroadcastPrivateMessage(serviceNumber As Integer, data() As Byte, vendorIdentifier As VendorIdentifier)

        Dim request As New UnconfirmedPrivateTransferRequest()
        request.MacAddress = New Byte() {&HFF}
        request.NetworkNumber = &HFF
        request.ServiceNumber = serviceNumber
        request.ServiceParameters = data
        request.VendorIdentifier = vendorIdentifier
        Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
        transaction.Execute()
    End Sub

    ''' <summary>
    ''' The new file is added through the collection's Add, and the same instance is returned to the
    ''' caller.
    ''' </summary>
    Public Overloads Overrides Function AddDatabaseFile(filename As String) As DatabaseFile
        Dim file As New BacnetDatabaseFile(Me, filename)
        Me.DatabaseFiles.Add(file)
        Return file
    End Function

    ''' <summary>
    ''' Names not in the collection are ignored; otherwise removal is handed to the file's own
    ''' Delete.
    ''' </summary>
    Public Overloads Overrides Sub RemoveDatabaseFile(filename As String)
        If Me.DatabaseFiles.Contains(filename) Then
            Me.DatabaseFiles(filename).Delete()
        End If
    End Sub

End Class
