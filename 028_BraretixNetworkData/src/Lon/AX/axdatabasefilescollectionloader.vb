' Fills a database-file collection by passing its owner to the AX communication layer's
' LoadDatabaseFileList. The owner must be a RootEntity whose object server is an AXObjectServer
' and which implements IDatabaseFileContainer, or a cast throws.
Imports Braretix.Network.Data.Lon.AX.Protocol.v2

Namespace Lon.AX
    Public Class AXDatabaseFilesCollectionLoader
        Implements INetworkObjectCollectionLoader

        Public Property Enabled As Boolean = True Implements INetworkObjectCollectionLoader.Enabled

        Public Sub LoadCollection(Of T As INetworkObject)(entityCollection As GenericNetworkObjectCollection(Of T)) Implements INetworkObjectCollectionLoader.LoadCollection
            Dim databaseFileContainer As RootEntity = DirectCast(CObj(entityCollection.Owner), RootEntity)
            Dim axServer As AXObjectServer = CType(databaseFileContainer.ObjectServer, AXObjectServer)

            axServer.CommunicationLayer.LoadDatabaseFileList(CType(CObj(entityCollection.Owner), IDatabaseFileContainer))

        End Sub
    End Class
End Namespace
