' Loads the folder entries of an AX device-folder node from the server. It validates the
' collection, its owner and the owner's object server, then raises Loading. It builds the owner's
' slash-separated path by walking up to the LonNetwork, sends a GetFolders transaction for that
' path, decodes the reply and adds each folder not yet present. Transaction failures are logged
' and rethrown wrapped.
Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Shared.Runtime

Namespace Lon.AX

    ''' <summary>
    ''' Provides a class that loads AXDevice folder collection
    ''' </summary>
    Friend Class AXDeviceFolderCollectionLoader
        Implements INetworkObjectCollectionLoader

        Public Event Loading(sender As Object, e As EventArgs)

        Public Property Enabled As Boolean = True Implements INetworkObjectCollectionLoader.Enabled

        ''' <summary>
        ''' Loads the devices collection.
        ''' </summary>
        ''' <param name="entityCollection">Devices collection.</param>
        Public Sub LoadCollection(Of T As INetworkObject)(entityCollection As GenericNetworkObjectCollection(Of T)) Implements INetworkObjectCollectionLoader.LoadCollection
            If entityCollection Is Nothing Then
                Throw New ArgumentNullException("entityCollection", "The entity collection cannot be null")
            ElseIf entityCollection.Owner Is Nothing Then
                Throw New ArgumentException("The owner of the collection cannot be null", "entityCollection.Owner")
            End If

            Dim objectServer As DataObjectServer = Nothing
            Dim rootEntityDevice As RootEntity = TryCast(entityCollection.Owner, RootEntity)

            If (rootEntityDevice IsNot Nothing) Then
                objectServer = rootEntityDevice.ObjectServer
            End If

            If Not TypeOf objectServer Is AXObjectServer Then
                Throw New InvalidOperationException("Invalid AXObjectServer.")
            End If

            RaiseEvent Loading(Me, EventArgs.Empty)

            Dim folderFullName As String = String.Empty
            Dim parentEntity As RootEntity = DirectCast(CObj(entityCollection.Owner), RootEntity)

            ' Each step prepends the current name: owner "B" under "A" under the network gives
            ' "A/B", and "/A/B" is sent. A chain with no LonNetwork ancestor reaches a null Owner
            ' and throws.
            Do While Not TypeOf parentEntity Is LonNetwork
                ' The slash goes only between names, so the path never ends with one.
                folderFullName = parentEntity.Name & IIf(folderFullName <> String.Empty, "/", String.Empty) & folderFullName
                parentEntity = parentEntity.Owner
            Loop

            Try
                ' The cast to CommunicationManager throws InvalidCastException if the server uses
                ' another communication layer type.
                Dim bcpTransactionInfo As BcpTransaction = DirectCast(DirectCast(objectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.GetFolders, 0, "/" & folderFullName, Nothing)
                bcpTransactionInfo.Execute()

                Dim folders = New TemplateFoldersInfo()
                Dim decoder = New MessageDecoder()
                decoder.Decode(folders, bcpTransactionInfo.ReceivedData.Data)

                For Each folderInfo As TemplateFolderInfo In folders.Folders
                    ' Names already in the collection are skipped, so repeated loads add no
                    ' duplicates. Entries no longer reported by the server are left in place.
                    If (Not entityCollection.Contains(folderInfo.FolderName)) Then
                        ' The owner is passed as the constructor argument. The cast to T fails
                        ' unless T accepts an AXDeviceFolder.
                        Dim folderConfigNode As T = CType(Activator.CreateInstance(GetType(AXDeviceFolder), entityCollection.Owner), T)
                        folderConfigNode.Name = folderInfo.FolderName

                        entityCollection.FastAdd(folderConfigNode)
                    End If
                Next

            Catch ex As TransactionException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw New TransactionException("Cannot retreive folders.", ex)
            End Try
        End Sub

    End Class
End Namespace
