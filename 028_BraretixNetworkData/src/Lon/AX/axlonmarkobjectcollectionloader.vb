Imports Braretix.Network.Data.Lon.AX.Protocol.v2

Namespace Lon.AX

    ''' <summary>
    ''' Provides a class that loads AXDevice lon mark object collection
    ''' </summary>
    Friend Class AXLonMarkObjectCollectionLoader
        Implements INetworkObjectCollectionLoader

        Public Event Loading(sender As Object, e As EventArgs)

        Public Property NumberOfLonMarkObjects As Integer

        Public Property Enabled As Boolean = True Implements INetworkObjectCollectionLoader.Enabled

        ''' <summary>
        ''' Loads the devices collection.
        ''' </summary>
        ''' <param name="entityCollection">Devices collection.</param>
        Public Sub LoadCollection(Of T As INetworkObject)(entityCollection As GenericNetworkObjectCollection(Of T)) Implements INetworkObjectCollectionLoader.LoadCollection
            ' Both the collection and its owner are required before the server is resolved.
            If entityCollection Is Nothing Then
                Throw New ArgumentNullException("entityCollection", "The entity collection cannot be null")
            ElseIf entityCollection.Owner Is Nothing Then
                Throw New ArgumentException("The owner of the collection cannot be null", "entityCollection.Owner")
            End If

            Dim objectServer As DataObjectServer = Nothing
            Dim ownerEntity As RootEntity = TryCast(entityCollection.Owner, RootEntity)

            If (ownerEntity IsNot Nothing) Then
                objectServer = ownerEntity.ObjectServer
            End If

            ' This also fails when the owner is not a RootEntity, because objectServer then stays
            ' Nothing.
            If Not TypeOf objectServer Is AXObjectServer Then
                Throw New InvalidOperationException("Invalid AXObjectServer.")
            End If

            RaiseEvent Loading(Me, EventArgs.Empty)

            Dim axServer As AXObjectServer = DirectCast(objectServer, AXObjectServer)
            ' The communication layer loads the device contents. The owner must be an AXDevice, or
            ' DirectCast throws InvalidCastException.
            axServer.CommunicationLayer.LoadDeviceContentsFromServer(DirectCast(CObj(entityCollection.Owner), AXDevice))
            ' The device's template gave the collection the loader of its LonMark objects; the collection counts as loaded
            ' once this returns, so that loader fills it now.
            If entityCollection.CollectionLoader IsNot Me Then entityCollection.CollectionLoader.LoadCollection(Of T)(entityCollection)
        End Sub
    End Class
End Namespace
