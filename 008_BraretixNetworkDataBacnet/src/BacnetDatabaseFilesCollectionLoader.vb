' Fills a file container with the names listed in one server directory. LoadCollection sends a
' ListFilesAndFoldersRequest for ParentHandle through the server of the owning RootEntity. It adds
' a BacnetDatabaseFile for each returned name to the owner's DatabaseFiles using FastAdd.
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database

Public Class BacnetDatabaseFilesCollectionLoader
    Implements INetworkObjectCollectionLoader
    Private m_ParentHandle As String

    Public ReadOnly Property ParentHandle As String
        Get
            Return Me.m_ParentHandle
        End Get
    End Property

    Private m_Enabled As Boolean = True
    Public Property Enabled As Boolean Implements INetworkObjectCollectionLoader.Enabled
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
        End Set
    End Property

    Public Sub New(parentHandle As String)
        Me.m_ParentHandle = parentHandle
    End Sub

    Public Sub LoadCollection(Of T As INetworkObject)(entityCollection As GenericNetworkObjectCollection(Of T)) Implements INetworkObjectCollectionLoader.LoadCollection

        Dim req = New ListFilesAndFoldersRequest()
        req.DirectoryPath = Me.m_ParentHandle

        ' The collection's owner must be a RootEntity whose ObjectServer is a BacnetObjectServer,
        ' and also an IBacnetDatabaseFileContainer. Otherwise the casts and calls below fail.
        Dim parentBacnetServer As DataObjectServer = Nothing
        If TypeOf (entityCollection.Owner) Is RootEntity Then
            parentBacnetServer = CType(entityCollection.Owner, RootEntity).ObjectServer
        End If

        Dim trans = CType(parentBacnetServer, BacnetObjectServer).CommunicationManager.CreateTransaction(req)
        Try
            ' When Execute returns False, nothing is added and no error is raised.
            If (trans.Execute()) Then
                Dim filesListResponse = CType(trans.ResponseObject, ListFilesAndFoldersSuccessResponse)

                ' Each listed name becomes the path passed to BacnetDatabaseFile, which keeps only
                ' its file-name part.
                For Each file In filesListResponse.Files
                    DirectCast(entityCollection.Owner, IBacnetDatabaseFileContainer).DatabaseFiles.FastAdd(New BacnetDatabaseFile(CType(entityCollection.Owner, IBacnetDatabaseFileContainer), file))
                Next
            End If
        Catch ex As DatabaseTransactionException
            ' A FileError response ends loading normally and keeps whatever was already added. Any
            ' other error code is rethrown.
            If ex.ErrorCode <> DatabaseResponseCode.FileError Then
                Throw
            End If
        End Try

    End Sub
End Class
