' Fills a collection from the BACnet server database. A search returns the handles of all objects
' of one type, optionally limited to those under a parent handle. For each handle, the node info
' is fetched and then passed, together with the collection owner and the handle, to a constructor
' of the configured child type. Child types therefore need a public constructor taking (owner,
' handle, node info), like the one BacnetDeviceFolder has.
Imports Braretix.Network.Data.BcpProtocol.v3
Public Class BacnetHandledObjectCollectionLoader
    Implements INetworkObjectCollectionLoader

    Private _ObjectTypeName As String
    Private _ChildType As System.Type
    Private _ParentHandle As String
    Public ReadOnly Property ObjectTypeName() As String
        Get
            Return _ObjectTypeName
        End Get
    End Property
    Public ReadOnly Property ChildType() As System.Type
        Get
            Return _ChildType
        End Get
    End Property
    Public ReadOnly Property ParentHandle() As String
        Get
            Return _ParentHandle
        End Get
    End Property
    Public Property Enabled() As Boolean = True Implements INetworkObjectCollectionLoader.Enabled

    ''' <summary>
    ''' Without a parent handle the search has no where clause and returns every object of the type.
    ''' </summary>
    Public Sub New(objectTypeName As String, childType As Type)
        Me.New(objectTypeName, childType, Nothing)
    End Sub
    Public Sub New(objectTypeName As String, childType As Type, parentHandle As String)
        MyBase.New()
        _ObjectTypeName = objectTypeName
        _ChildType = childType
        _ParentHandle = parentHandle
    End Sub

    Public Sub LoadCollection(Of T As INetworkObject)(entityCollection As GenericNetworkObjectCollection(Of T)) Implements INetworkObjectCollectionLoader.LoadCollection
        Dim server As BacnetObjectServer = Nothing
        ' The server is reached through the collection owner, which must be a RootEntity.
        If TypeOf (entityCollection.Owner) Is RootEntity Then
            server = DirectCast(DirectCast(entityCollection.Owner, RootEntity).ObjectServer, BacnetObjectServer)
        End If
        If Not server.IsOpen Then Throw New InvalidOperationException("The server is not connected.")

        'Search the networks
        Dim search As New Database.SearchRequest
        search.StartPointHandle = server.CommunicationManager.ServerInfo.SystemHandle
        ' Type name "BacnetDevice" with parent "H1" gives the filter: select handle from
        ' bacnet:BacnetDevice where parent.handle='H1'.
        search.Filter = "select handle from bacnet:" & _ObjectTypeName
        If Not String.IsNullOrEmpty(_ParentHandle) Then search.Filter &= " where parent.handle='" & _ParentHandle & "'"
        Dim transaction As BcpTransaction = server.CommunicationManager.CreateTransaction(search)
        ' A failed search leaves the collection unchanged, and a failed node-info read skips only
        ' that handle.
        If transaction.Execute Then
            'Read the network info for each network found
            Dim response As Database.SearchSuccessResponse = DirectCast(transaction.ResponseObject, Database.SearchSuccessResponse)
            For Each handle As String In response.HandleList
                Dim nodeInfoRequest As New Database.GetNodeInfoRequest
                nodeInfoRequest.NodeHandle = handle
                transaction = server.CommunicationManager.CreateTransaction(nodeInfoRequest)
                If transaction.Execute Then
                    Dim nodeInfo As Database.GetNodeInfoSuccessResponse = DirectCast(transaction.ResponseObject, Database.GetNodeInfoSuccessResponse)
                    Dim entry As INetworkObject = DirectCast(Activator.CreateInstance(_ChildType, entityCollection.Owner, handle, nodeInfo), INetworkObject)
                    ' Entries whose name is already in the collection are dropped, so of two
                    ' objects with the same name only the first one found is kept.
                    If Not entityCollection.Contains(entry.Name) Then entityCollection.FastAdd(DirectCast(entry, T))
                End If

            Next
        End If
    End Sub

End Class
