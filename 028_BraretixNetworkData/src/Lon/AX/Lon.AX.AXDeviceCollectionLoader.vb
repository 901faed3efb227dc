' Fills a network-object collection with AX devices fetched through the object server of the
' collection's owner. The loader type is fixed at construction and decides the search text: either
' a program-id filter taken from ProgramId, or a slash-joined folder path built by walking the
' owner chain up to the LonNetwork. LoadCollection checks the collection and its owner, raises
' Loading, runs a GetDevices transaction through the server's communication manager, decodes the
' reply into template device records, and adds each device whose name is not already present. A
' TransactionException is logged and rethrown wrapped.
Option Explicit On

Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Shared.Runtime

Namespace Lon.AX

    Friend Class AXDeviceCollectionLoader

        Implements INetworkObjectCollectionLoader

        ' Members
        Private Const SearchByProgramId As String = "pid "
        Private Const SearchBySubSystem As String = "sub /"

        Delegate Sub LoadingEventHandler(sender As Object, e As EventArgs)

        ''' <summary>
        ''' There is no setter, so a loader's search mode cannot change after construction.
        ''' </summary>
        Private m_CollectionLoaderType As AXDeviceCollectionLoaderType
        ''' <summary>
        ''' Only read in ProgramId mode, where it must be set before LoadCollection runs or that
        ''' call throws.
        ''' </summary>
        Private m_ProgramID As ProgramIdInfo
        ''' <summary>
        ''' Exposed through the interface, but LoadCollection does not check it itself.
        ''' </summary>
        Private m_Enabled As Boolean = True

        ' Events
        Public Event Loading As LoadingEventHandler


        ''' <summary>
        ''' Gets the type of method to use for devices retrieval.
        ''' </summary>
        ''' <value>An AXDeviceCollectionLoaderType member.</value>
        ''' <returns>An AXDeviceCollectionLoaderType member.</returns>
        Public ReadOnly Property CollectionLoaderType As AXDeviceCollectionLoaderType
            Get
                Return m_CollectionLoaderType
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the ProgramId member used to filter search or load devices.
        ''' </summary>
        ''' <value>A ProgramIdInfo object.</value>
        ''' <returns>A ProgramIdInfo object.</returns>
        Public Property ProgramId As ProgramIdInfo
            Get
                Return m_ProgramID
            End Get
            Set(value As ProgramIdInfo)
                m_ProgramID = value
            End Set
        End Property

        Public Property Enabled As Boolean Implements INetworkObjectCollectionLoader.Enabled
            Get
                Return m_Enabled
            End Get
            Set(value As Boolean)
                m_Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Creates a new instance of the AXDeviceCollectionLoader class.
        ''' </summary>
        ''' <param name="collectionLoaderType">An AXDeviceCollectionLoaderType member.</param>        
        Public Sub New(collectionLoaderType As AXDeviceCollectionLoaderType)
            m_CollectionLoaderType = collectionLoaderType
        End Sub

        ''' <summary>
        ''' Loads the collection from AX database.
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <param name="entityCollection">The collection to use as a receiver of items.</param>        
        Public Sub LoadCollection(Of T As INetworkObject)(ByVal entityCollection As GenericNetworkObjectCollection(Of T)) Implements INetworkObjectCollectionLoader.LoadCollection
            Dim owner As RootEntity
            Dim objectServer As DataObjectServer
            Dim searchCriteria As String

            If entityCollection Is Nothing Then
                Throw New ArgumentNullException("entityCollection", "The entity collection cannot be null")
            End If
            If entityCollection.Owner Is Nothing Then
                Throw New ArgumentException("The owner of the collection cannot be null", "entityCollection.Owner")
            End If

            objectServer = Nothing

            ' An owner that is not a RootEntity leaves objectServer as Nothing, and TypeOf Nothing
            ' is False, so the next check throws InvalidOperationException.
            If TypeOf entityCollection.Owner Is RootEntity Then
                objectServer = CType(entityCollection.Owner, RootEntity).ObjectServer
            End If
            If Not TypeOf objectServer Is AXObjectServer Then
                Throw New InvalidOperationException("Invalid AXObjectServer.")
            End If

            ' Raised after validation but before ProgramId is read, so a handler can still set
            ' ProgramId for this load.
            RaiseEvent Loading(Me, EventArgs.Empty)

            searchCriteria = String.Empty

            ' Any other loader type leaves the search text empty.
            Select Case CollectionLoaderType
                Case AXDeviceCollectionLoaderType.ProgramId
                    If ProgramId Is Nothing Then
                        Throw New InvalidOperationException("ProgramId cannot be null.")
                    End If
                    searchCriteria = AXDeviceCollectionLoader.SearchByProgramId & ProgramId.ProgramId
                Case AXDeviceCollectionLoaderType.Folder
                    owner = CType(entityCollection.Owner, RootEntity)

                    ' Each owner's name is prepended. For example, folder Floor inside Building
                    ' inside the network gives "Building/Floor", then "sub /Building/Floor". If
                    ' the owner is the network itself, only "sub /" is sent.
                    While Not TypeOf owner Is LonNetwork
                        searchCriteria = owner.Name & IIf(searchCriteria <> String.Empty, "/", String.Empty) & searchCriteria
                        owner = owner.Owner
                    End While

                    searchCriteria = AXDeviceCollectionLoader.SearchBySubSystem & searchCriteria
            End Select

            Try
                Dim tx As BcpTransaction

                ' The casts throw InvalidCastException if the communication layer is not a
                ' CommunicationManager, and that exception is not caught below.
                tx = CType(CType(objectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.GetDevices, 0, searchCriteria, Nothing)
                tx.Execute()

                Dim result As New TemplateDevicesInfo
                Dim decoder As New MessageDecoder

                ' The raw reply bytes are decoded into result, which supplies the Devices list.
                decoder.Decode(result, tx.ReceivedData.Data)

                For Each device As TemplateDeviceInfo In result.Devices
                    ' Matching is by name only. Existing entries are kept, and repeated loads add
                    ' no duplicates.
                    If Not entityCollection.Contains(device.Name) Then
                        Dim axDevice As New AXDevice(CType(entityCollection.Owner, IDeviceContainer))

                        axDevice.InitializeFromTemplate(device)
                        ' Boxing through CObj lets the AXDevice be cast to T at run time. This
                        ' throws if T is a type AXDevice does not fit.
                        entityCollection.FastAdd(CType(CObj(axDevice), T))
                    End If
                Next
            Catch ex As TransactionException
                ' Only transaction failures are logged and wrapped, with the original kept as the
                ' inner exception. Other exceptions reach the caller unchanged.
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw New TransactionException("Cannot retreive devices.", ex)
            End Try
        End Sub

    End Class

End Namespace
