' Implements the AX communication layer on top of the BCP protocol. Each operation on devices,
' network variables, configuration properties, bindings and database files becomes a request
' object. CreateTransaction wraps that request in a LonBcpTransaction on the inherited stream, the
' transaction runs synchronously, and the code casts the success response to the expected type. A
' per-item response code other than OK becomes a FieldBusTransactionException. Server jobs
' returned by type-change, binding and commissioning requests are waited on through
' DatabaseJobManager before the call returns. Connection state lives in the base
' BcpCommunicationManager: the OpenConnection overloads forward to its Connect, and its
' OnConnectionLost is relayed as the interface's ConnectionLost event.
Imports System.Net
Imports System.Threading
Imports Braretix.Network.Data.BcpProtocol
Imports Braretix.Network.Data.BcpProtocol.Events
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.Lon.AX.Drf
Imports Braretix.Network.Data.Lon.AX.Protocol
Imports Braretix.Network.Data.Roles
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Tools.Threading

Namespace Lon.AX.Protocol.v3
    ''' <summary>
    ''' Most interface members are implemented as Private, so callers reach them only through an
    ''' IAXCommunicationLayer reference, not through this class directly.
    ''' </summary>
    Public Class LonBcpCommunicationManager
        Inherits BcpCommunicationManager
        Implements IAXCommunicationLayer

#Region "Variables"
        ''' <summary>
        ''' Together with the next constant, this forms the fallback directory "system\dbfiles" used
        ''' by GetFullDatabaseFileName for owners that are not a device, LonMark object or network.
        ''' </summary>
        Private Const BcpSystemDirectory As String = "system"
        Private Const BcpDatabaseFileDirectory As String = "dbfiles"
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Every request sent by this class goes through here, so each transaction is bound to this
        ''' manager and to the stream it currently holds. The callers cast ResponseObject to the
        ''' success type they expect for their request.
        ''' </summary>
        Public Overrides Function CreateTransaction(requestObject As Object) As BcpTransaction
            Return New LonBcpTransaction(Me, Me.Stream, requestObject)
        End Function

        ''' <summary>
        ''' Notification that the communication was lost.
        ''' </summary>
        Private Event ConnectionLost As IAXCommunicationLayer.ConnectionLostEventHandler Implements IAXCommunicationLayer.ConnectionLost

        ''' <summary>
        ''' With no tunnels given, this overload forwards to the tunnel overload with a null list.
        ''' </summary>
        Private Sub OpenConnection(serverEndPoint As IPEndPoint, authenticationCode As String) Implements IAXCommunicationLayer.OpenConnection
            ' Nothing converts to both String and List, so the call could also match the
            ' username/password overload; the cast picks the tunnel overload.
            OpenConnection(serverEndPoint, authenticationCode, CType(Nothing, List(Of BcpTunnelEndPointInfo)))
        End Sub

        ''' <summary>
        ''' Calls Connect without checking Connected first, unlike the username/password overload
        ''' below.
        ''' </summary>
        Private Sub OpenConnection(serverEndPoint As IPEndPoint, authenticationCode As String, tunnelsInfo As List(Of BcpTunnelEndPointInfo)) Implements IAXCommunicationLayer.OpenConnection
            Connect(serverEndPoint, authenticationCode, tunnelsInfo)
        End Sub

        Private Sub OpenConnection(serverEndPoint As System.Net.IPEndPoint, username As String, password As String) Implements IAXCommunicationLayer.OpenConnection
            OpenConnection(serverEndPoint, username, password, Nothing)
        End Sub

        Private Sub OpenConnection(serverEndPoint As System.Net.IPEndPoint, username As String, password As String, tunnelsInfo As List(Of BcpTunnelEndPointInfo)) Implements IAXCommunicationLayer.OpenConnection
            ' A second open on a live connection is ignored rather than reconnecting with the new
            ' credentials or tunnels.
            If Me.Connected Then
                Return
            End If
            Me.Connect(serverEndPoint, username, password, tunnelsInfo)
        End Sub

        ''' <summary>
        ''' Disconnect is inherited, and so is the Connected state that IsConnected reports below.
        ''' </summary>
        Private Sub CloseConnection() Implements IAXCommunicationLayer.CloseConnection
            Me.Disconnect()
        End Sub

        Private Function IsConnected() As Boolean Implements IAXCommunicationLayer.IsConnected
            Return Me.Connected
        End Function

        ''' <summary>
        ''' Obtains the requested network tree from the database
        ''' </summary>
        ''' <returns>the string resulting of the network tree parsing from the server</returns>
        Public Function GetNetworkTree(startPointHandle As String, options As NetworkTreeBuildOptions) As String Implements IAXCommunicationLayer.GetNetworkTree
            ' The build mode is fixed to all LON devices; only the start point and the extra
            ' properties vary per call.
            Dim request As New GetNetworkTreeRequest
            request.BuildMode = DatabaseTreeBuildMode.AllLonDevices
            request.StartPointHandle = startPointHandle

            ' The flag walks 1, 2, 4 up to 512 and stops at 1024, so exactly ten bits of options
            ' are examined and higher bits are ignored. For options with bits 1 and 4 set, two
            ' entries are added, in ascending bit order.
            Dim maxFlag As Integer = 1023
            Dim flag As Integer = 1
            Do While flag < maxFlag
                Dim flagOption = CType(options And flag, NetworkTreeBuildOptions)

                If flagOption <> NetworkTreeBuildOptions.None Then
                    ' The enum value is mapped back to its field by name, and the field's
                    ' DescriptionAttribute text is the property name sent to the server. A flag
                    ' whose field has no description adds nothing.
                    Dim attributes = GetType(NetworkTreeBuildOptions).GetField(flagOption.ToString).GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)

                    If attributes.Length > 0 Then
                        request.PropertiesToInclude.Add(CType(attributes(0), System.ComponentModel.DescriptionAttribute).Description)
                    End If
                End If

                flag <<= 1
            Loop

            ' The response's XmlTree is returned as-is; parsing the tree is left to the caller.
            Dim transaction = CType(Me.CreateTransaction(request), LonBcpTransaction)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, GetNetworkTreeSuccessResponse)
            Return response.XmlTree
        End Function

        ''' <summary>
        ''' Wraps the single element in a one-item list and picks its bytes out of the dictionary
        ''' the batch reader returns, so both paths share the same batching and error handling.
        ''' </summary>
        Private Function ReadConfigurationPropertyElementValue(element As AXConfigurationPropertyElement, forceReadFromDevice As Boolean) As Byte() Implements IAXCommunicationLayer.ReadConfigurationPropertyElementValue
            Dim elementList As New List(Of AXConfigurationPropertyElement)
            elementList.Add(element)

            Dim results = Me.ReadConfigurationPropertyElementsValue(elementList, forceReadFromDevice)

            Return results(element)
        End Function

        Private Function ReadConfigurationPropertyElementsValue(elements As List(Of AXConfigurationPropertyElement), forceReadFromDevice As Boolean) As Dictionary(Of AXConfigurationPropertyElement, Byte()) Implements IAXCommunicationLayer.ReadConfigurationPropertyElementsValue
            ' Do we have something to do?
            If elements.Count = 0 Then
                ' An empty list yields Nothing rather than an empty dictionary, so callers of the
                ' batch method must handle a null result.
                Return Nothing
            End If

            ' Results are keyed by element; Dictionary.Add throws if the same element appears
            ' twice in the input list.
            Dim results As New Dictionary(Of AXConfigurationPropertyElement, Byte())

            ' Sort the elements to assure that the read will be optimized.
            Dim request As New ReadConfigurationPropertyRequest
            ' All addressing comes from the first element, so every element in the list is read
            ' from that one device and network interface.
            request.DeviceHandle = CType(elements(0).Device, AXDevice).Handle
            request.DeviceNodeId = CType(elements(0).Device, AXDevice).NodeId
            request.DeviceSubnetId = CType(elements(0).Device, AXDevice).SubnetId
            request.NetworkInterfaceName = CType(elements(0).Network, AXNetwork).InterfaceName

            'Sort elements
            Dim elementsToProcess As New List(Of AXConfigurationPropertyElement)(elements)

            ' Grouped elements to send through the network
            Dim elementsToSend As New List(Of AXConfigurationPropertyElement)
            ' Read-only elements are held back from the contiguous batches and fetched together in
            ' one last request after the loop.
            Dim elementsReadOnly As New List(Of AXConfigurationPropertyElement)

            'Initialization for next memory offset to read
            Dim lastMemoryOffsetProcessed As Integer
            Dim lastMemoryLengthProcessed As Integer
            ' Together with the starting offset, a length of zero makes the first writable element
            ' count as contiguous, so it always opens the first batch.
            lastMemoryLengthProcessed = 0

            'Fetch minimum memory offset
            For i = 0 To elementsToProcess.Count - 1
                If Not elementsToProcess(i).ConfigurationProperty.IsNci Then
                    ' The start offset is taken from the first non-NCI element (read-only ones
                    ' included). If every element is an NCI, it stays 0 and no batch is ever
                    ' formed.
                    lastMemoryOffsetProcessed = elementsToProcess(i).MemoryOffset
                    Exit For
                End If
            Next

            ' Consumes the list from the front. Example with six writable elements A@0 (length 2),
            ' B@20, C, D, E, F: A is contiguous and joins the batch. B leaves five remaining and
            ' sits at 20, not 0+2, so [A] is sent alone. After the reset, B starts a new batch.
            ' Once fewer than five elements remain, gaps no longer split batches.
            Do While elementsToProcess.Count > 0
                Dim sendData As Boolean

                'treat NCI for device config,No need to send them
                If elementsToProcess(0).ConfigurationProperty.IsNci Then
                    Dim nciElement As AXConfigurationPropertyElement = elementsToProcess(0)
                    ' NCI elements never go to the server; their value is the raw value already
                    ' held by the linked NCI.
                    results.Add(nciElement, nciElement.ConfigurationProperty.LinkedNci.RawValue)
                    elementsToProcess.RemoveAt(0)
                ElseIf elementsToProcess(0).ConfigurationProperty.ReadOnly Then
                    ' Removed from the work list here, so they do not affect offsets or batch
                    ' boundaries.
                    elementsReadOnly.Add(elementsToProcess(0))
                    elementsToProcess.RemoveAt(0)
                Else
                    ' Do not send the message right now if there are more than 4
                    ' remaining elements and if the next element has a lot of hole 
                    ' between the memory layout.
                    If elementsToProcess.Count >= 5 AndAlso elementsToProcess(0).MemoryOffset <> lastMemoryOffsetProcessed + lastMemoryLengthProcessed Then
                        ' The head element is not consumed here; it stays first in the list and
                        ' starts the next batch after the reset below.
                        sendData = True
                    Else
                        ' The last offset plus the last MaxLength is where the next element must
                        ' start to join this batch.
                        elementsToSend.Add(elementsToProcess(0))
                        lastMemoryOffsetProcessed = elementsToProcess(0).MemoryOffset
                        lastMemoryLengthProcessed = elementsToProcess(0).MaxLength
                        elementsToProcess.RemoveAt(0)

                        ' If there is no more element to analyze, send them
                        sendData = elementsToProcess.Count = 0
                    End If
                End If

                ' The empty-list test also flushes a batch when the loop ends on an NCI or
                ' read-only element. The helper returns immediately if the batch is empty.
                If sendData OrElse elementsToProcess.Count = 0 Then
                    ' Read the configuration properties...
                    ReadConfigurationPropertyElements(request, forceReadFromDevice, elementsToSend, results)
                    elementsToSend.Clear()

                    ' Next memory offset

                    If elementsToProcess.Count > 0 Then
                        ' Resetting the length to zero makes the head element contiguous on the
                        ' next pass, so it is added rather than splitting again.
                        lastMemoryOffsetProcessed = elementsToProcess(0).MemoryOffset
                        lastMemoryLengthProcessed = 0
                        sendData = False
                    End If
                End If
            Loop

            ' Read the configuration properties...
            ReadConfigurationPropertyElements(request, forceReadFromDevice, elementsReadOnly, results)

            Return results
        End Function

        ''' <summary>
        ''' Sends one batch and adds one result per element, in order. The request object is shared
        ''' across batches, so its per-element lists are cleared before refilling while the device
        ''' addressing stays.
        ''' </summary>
        Private Sub ReadConfigurationPropertyElements(request As ReadConfigurationPropertyRequest, forceReadFromDevice As Boolean, elements As List(Of AXConfigurationPropertyElement), result As Dictionary(Of AXConfigurationPropertyElement, Byte()))

            If elements.Count = 0 Then
                Return
            End If

            ' Without these clears, entries from the previous batch would be sent again and the
            ' response would no longer line up with the elements.
            request.IsConstant.Clear()
            request.ReadFromDevice.Clear()
            request.Length.Clear()
            request.Offset.Clear()

            For Each element As ConfigurationPropertyElement In elements
                request.IsConstant.Add(CType(elements(0), ConfigurationPropertyElement).ReadOnly)
                ' The forceReadFromDevice flag is repeated once per element because the request
                ' carries a parallel list for each field.
                request.ReadFromDevice.Add(forceReadFromDevice)
                request.Offset.Add(element.MemoryOffset)
                request.Length.Add(element.MaxLength)
            Next

            Dim transaction = Me.CreateTransaction(request)
            ' The timeout grows with batch size but never drops below the transaction's default.
            ' CType rounds half to even, so 5 elements give 2 and 40 give 20.
            transaction.TimeOut = Math.Max(CType(elements.Count / 2, Integer), transaction.TimeOut)

            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, ReadConfigurationPropertySuccessResponse)
            ' Response codes are matched to elements by index. The first code that is not OK
            ' aborts the whole call, and results already added for earlier elements are discarded
            ' with the exception.
            For i = 0 To response.ValueResponseCode.Length - 1
                If response.ValueResponseCode(i) <> FieldBusResponseCode.OK Then
                    Throw New FieldBusTransactionException(String.Format("Unable to read the configuration property {0}. The error was: {1}.", elements(i).ConfigurationProperty.Name, response.ValueResponseCode(i).ToString), response.ValueResponseCode(i), Nothing, transaction.ResponseObject)
                End If

                result.Add(elements(i), response.Value(i))
            Next
        End Sub

        ''' <summary>
        ''' A single write reuses the batch path, so its validation and error reporting match the
        ''' multi-element write.
        ''' </summary>
        Private Sub WriteConfigurationPropertyElementValue(element As AXConfigurationPropertyElement) Implements IAXCommunicationLayer.WriteConfigurationPropertyElementValue
            Dim elementList As New List(Of AXConfigurationPropertyElement)
            elementList.Add(element)

            Me.WriteConfigurationPropertyElementsValue(elementList)
        End Sub

        ''' <summary>
        ''' Uses the same front-consuming batching as the read path, but read-only elements are not
        ''' set aside; every non-NCI element is written in contiguous batches.
        ''' </summary>
        Private Sub WriteConfigurationPropertyElementsValue(elements As List(Of AXConfigurationPropertyElement)) Implements IAXCommunicationLayer.WriteConfigurationPropertyElementsValue
            ' Do we have something to do?
            If elements.Count = 0 Then
                Return
            End If

            ' Sort the elements to assure that the read will be optimized.
            Dim request As New WriteConfigurationPropertyRequest
            ' As on the read path, the target device and interface come from the first element
            ' only.
            request.DeviceHandle = CType(elements(0).Device, AXDevice).Handle
            request.DeviceNodeId = CType(elements(0).Device, AXDevice).NodeId
            request.DeviceSubnetId = CType(elements(0).Device, AXDevice).SubnetId
            request.NetworkInterfaceName = CType(elements(0).Network, AXNetwork).InterfaceName

            ' Sort elements
            Dim elementsToProcess As New List(Of AXConfigurationPropertyElement)(elements)

            ' Grouped elements to send through the network
            Dim elementsToSend As New List(Of AXConfigurationPropertyElement)


            ' Initialization for next memory offset to write
            Dim lastMemoryOffsetProcessed As Integer
            ' A zero length makes the first writable element count as contiguous with the starting
            ' offset, so it always opens the first batch.
            Dim lastMemoryLengthProcessed As Integer = 0
            Dim sendData As Boolean

            'Fetch minimum memory offset
            For i = 0 To elementsToProcess.Count - 1
                If Not elementsToProcess(i).ConfigurationProperty.IsNci Then
                    lastMemoryOffsetProcessed = elementsToProcess(i).MemoryOffset
                    Exit For
                End If
            Next

            Do While elementsToProcess.Count > 0
                'Treat NCI for device config,no need to set them because ther are already setted
                If elementsToProcess(0).ConfigurationProperty.IsNci Then
                    Dim nciElement As AXConfigurationPropertyElement = elementsToProcess(0)
                    ' NCI elements are applied by copying the element's raw value into the linked
                    ' NCI locally; nothing is sent for them.
                    nciElement.ConfigurationProperty.LinkedNci.RawValue = CType(elementsToProcess(0), ConfigurationPropertyElement).RawValue
                    elementsToProcess.RemoveAt(0)
                Else
                    ' Do not send the message right now if there are more than 4
                    ' remaining elements and if the next element has a lot of hole 
                    ' between the memory layout.
                    If elementsToProcess.Count < 5 OrElse elementsToProcess(0).MemoryOffset = lastMemoryOffsetProcessed + lastMemoryLengthProcessed Then
                        ' Fewer than five remaining elements are always batched together
                        ' regardless of gaps; otherwise only an element starting exactly at offset
                        ' + length of the previous one joins.
                        elementsToSend.Add(elementsToProcess(0))
                        lastMemoryOffsetProcessed = elementsToProcess(0).MemoryOffset
                        lastMemoryLengthProcessed = elementsToProcess(0).MaxLength
                        elementsToProcess.RemoveAt(0)

                        ' If there is no more element to analyze, send them
                        sendData = elementsToProcess.Count = 0
                    Else
                        ' The head element stays in the list and opens the next batch after the
                        ' offset reset below.
                        sendData = True
                    End If
                End If

                ' Send data if needed
                If sendData OrElse (elementsToProcess.Count = 0 AndAlso elementsToSend.Count > 0) Then
                    ' Write the configuration properties...
                    For Each element As ConfigurationPropertyElement In elementsToSend
                        ' Each value is taken from the element's root field node at exactly
                        ' MaxLength bytes, matching the length the batching used.
                        request.Offset.Add(element.MemoryOffset)
                        request.Value.Add(element.RootFieldNode.GetRawValueOfSize(element.MaxLength))
                    Next

                    Dim transaction = Me.CreateTransaction(request)
                    ' Same scaling as the read path: half the batch size, rounded half to even, or
                    ' the default timeout if that is larger.
                    transaction.TimeOut = Math.Max(CType(elementsToSend.Count / 2, Integer), transaction.TimeOut)
                    transaction.Execute()

                    Dim response = CType(transaction.ResponseObject, WriteConfigurationPropertySuccessResponse)

                    ' Codes are matched to the batch by index. A failure stops the call, leaving
                    ' earlier batches already written on the device.
                    For i = 0 To response.ValueResponseCode.Length - 1
                        If response.ValueResponseCode(i) <> FieldBusResponseCode.OK Then
                            Throw New FieldBusTransactionException(String.Format("Unable to write the configuration property {0}. The error was: {1}.", elementsToSend(i).ConfigurationProperty.Name, response.ValueResponseCode(i).ToString), response.ValueResponseCode(i), Nothing, transaction.ResponseObject)
                        End If
                    Next i

                    ' Once the batch is written, its elements are dropped here; the request lists
                    ' themselves are cleared only below, when more elements remain.
                    elementsToSend.Clear()

                    ' Next memory offset
                    If elementsToProcess.Count > 0 Then
                        lastMemoryOffsetProcessed = elementsToProcess(0).MemoryOffset
                        lastMemoryLengthProcessed = 0
                        sendData = False

                        ' The request object is reused for the next batch, so its lists must be
                        ' emptied or earlier values would be written again.
                        request.Flags.Clear()
                        request.Offset.Clear()
                        request.Value.Clear()
                    End If
                End If
            Loop
        End Sub

        Private Sub RefreshDeviceConfigurationProperties(device As AXDevice) Implements IAXCommunicationLayer.RefreshDeviceConfigurationProperties
            'No action required because is done by the server
            'propagateChangesToClient is called by server
        End Sub

        ''' <summary>
        ''' Reads one variable through single-entry request lists, unauthenticated, so only index 0
        ''' of the response is examined.
        ''' </summary>
        Private Function GetNetworkVariableValue(variable As AXNetworkVariable) As Byte() Implements IAXCommunicationLayer.GetNetworkVariableValue
            Dim request As New ReadNetworkVariableRequest
            request.DeviceHandle = CType(variable.Device, AXDevice).Handle
            request.DeviceNodeId = CType(variable.Device, AXDevice).NodeId
            request.DeviceSubnetId = CType(variable.Device, AXDevice).SubnetId
            request.IsAuthenticated.Add(False)
            request.NetworkInterfaceName = CType(variable.Network, AXNetwork).InterfaceName
            request.NetworkVariableIndex.Add(variable.Index)

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, ReadNetworkVariableSuccessResponse)
            ' The exception message is just the response code name, unlike the configuration
            ' property paths, which name the property.
            If response.ValueResponseCode(0) <> FieldBusResponseCode.OK Then
                Throw New FieldBusTransactionException(response.ValueResponseCode(0).ToString, response.ValueResponseCode(0), Nothing, transaction.ResponseObject)
            Else
                Return response.Value(0)
            End If
        End Function

        ''' <summary>
        ''' Same addressing as the read; the single value goes in a one-entry list alongside the
        ''' index.
        ''' </summary>
        Private Sub SetNetworkVariableValue(variable As AXNetworkVariable, value As Byte()) Implements IAXCommunicationLayer.SetNetworkVariableValue
            Dim request As New WriteNetworkVariableRequest
            request.DeviceHandle = CType(variable.Device, AXDevice).Handle
            request.DeviceNodeId = CType(variable.Device, AXDevice).NodeId
            request.DeviceSubnetId = CType(variable.Device, AXDevice).SubnetId
            request.IsAuthenticated.Add(False)
            request.NetworkInterfaceName = CType(variable.Network, AXNetwork).InterfaceName
            request.NetworkVariableIndex.Add(variable.Index)
            request.Value.Add(value)

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, WriteNetworkVariableSuccessResponse)
            If response.ValueResponseCode(0) <> FieldBusResponseCode.OK Then
                Throw New FieldBusTransactionException(response.ValueResponseCode(0).ToString, response.ValueResponseCode(0), Nothing, transaction.ResponseObject)
            End If
        End Sub

        Private Sub ChangeNetworkVariableType(variable As AXNetworkVariable, newType As TypeFormatInfo) Implements IAXCommunicationLayer.ChangeNetworkVariableType
            'Change the type of the network variable.
            Dim request As New ChangeNetworkVariableTypeRequest
            request.DeviceHandle = CType(variable.Device, AXDevice).Handle
            request.DeviceNodeId = CType(variable.Device, AXDevice).NodeId
            request.DeviceSubnetId = CType(variable.Device, AXDevice).SubnetId
            request.NetworkInterfaceName = CType(variable.Network, AXNetwork).InterfaceName
            ' The new type is passed as program id, type index and scope. The component index is
            ' the memory offset of the variable's type configuration property.
            request.IsConfigurationProperty.Add(True)
            request.NetworkVariableIndex.Add(variable.Index)
            request.ProgramId.Add(newType.ProgramId.ProgramId)
            request.TypeIndex.Add(newType.TypeRootNode.NodeInfo.TypeIndex)
            request.TypeScope.Add(newType.Scope)
            request.ComponentIndex.Add(variable.NvTypeConfigurationProperty.MemoryOffset)

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, ChangeNetworkVariableTypeSuccessResponse)

            ' A postponed change or one without a job handle returns at once; otherwise the call
            ' blocks until the job finishes or 30000 ms elapse.
            If Not response.IsPostponed AndAlso Not String.IsNullOrEmpty(response.JobHandle) Then
                Dim jobManager = New Database.DatabaseJobManager(Me, response.JobHandle)
                jobManager.TimeOut = 30000 '30 seconds
                jobManager.JobName = "change network variable type"
                jobManager.WaitForJobToComplete()
            End If
        End Sub

        ''' <summary>
        ''' FromDevice is false, so the server answers from its own data rather than querying the
        ''' device.
        ''' </summary>
        Private Function GetNetworkVariableInfo(variable As AXNetworkVariable) As NetworkVariableInfo Implements IAXCommunicationLayer.GetNetworkVariableInfo
            Dim request As New GetNetworkVariableManagementRequest
            request.DeviceHandle = CType(variable.Device, AXDevice).Handle
            request.DeviceNodeId = CType(variable.Device, AXDevice).NodeId
            request.DeviceSubnetId = CType(variable.Device, AXDevice).SubnetId
            request.NetworkInterfaceName = CType(variable.Network, AXNetwork).InterfaceName
            request.NetworkVariableIndex.Add(variable.Index)
            request.AuthentificationRequired.Add(False)
            request.FromDevice.Add(False)

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, GetNetworkVariableManagementSuccessResponse)
            ' The type is rebuilt from the first entry of each response array, with the scope cast
            ' to the DRF file scope and the source marked as a network variable.
            Dim type As New TypeFormatInfo(response.TypeIndex(0), CType(response.TypeScope(0), Lon.Drf.FileScope), New ProgramIdInfo(response.ProgramId(0)), Lon.Drf.TypeTreeSource.NetworkVariable)

            Return New NetworkVariableInfo(type, response.Selector(0))
        End Function

        ''' <summary>
        ''' Source-direction links for the variable; the target list below is identical except for
        ''' the direction.
        ''' </summary>
        Private Function GetNetworkVariableHubList(variable As AXNetworkVariable, allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection Implements IAXCommunicationLayer.GetNetworkVariableHubList
            Dim request As New GetNetworkVariableLinkRequest
            request.DeviceHandle = CType(variable.Device, AXDevice).Handle
            request.DeviceNodeId = CType(variable.Device, AXDevice).NodeId
            request.DeviceSubnetId = CType(variable.Device, AXDevice).SubnetId
            request.NetworkInterfaceName = CType(variable.Network, AXNetwork).InterfaceName
            request.NetworkVariableIndex = variable.Index
            request.LinkDirection = NetworkVariableLinkDirection.Source

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, GetNetworkVariableLinkSuccessResponse)
            Dim result As New NetworkVariableLinkCollection()

            result.AllowDuplicateSubnetNodeId = allowDuplicateSubnetNodeId

            ' Each returned index, with its subnet and node id, becomes a link on the variable's
            ' network with an empty name. The collection's duplicate rule is set before any link
            ' is added.
            For i = 0 To response.NetworkVariableIndex.Length - 1
                result.Add(New NetworkVariableLink(CType(variable.Network, LonNetwork), response.SubnetId(i), response.NodeId(i), String.Empty, response.NetworkVariableIndex(i)))
            Next

            Return result
        End Function

        Private Function GetNetworkVariableTargetList(variable As AXNetworkVariable, allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection Implements IAXCommunicationLayer.GetNetworkVariableTargetList
            Dim request As New GetNetworkVariableLinkRequest
            request.DeviceHandle = CType(variable.Device, AXDevice).Handle
            request.DeviceNodeId = CType(variable.Device, AXDevice).NodeId
            request.DeviceSubnetId = CType(variable.Device, AXDevice).SubnetId
            request.NetworkInterfaceName = CType(variable.Network, AXNetwork).InterfaceName
            request.NetworkVariableIndex = variable.Index
            ' Destination direction returns the variables this one is bound to, where the hub list
            ' asks for the sources.
            request.LinkDirection = NetworkVariableLinkDirection.Destination

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, GetNetworkVariableLinkSuccessResponse)
            Dim result As New NetworkVariableLinkCollection()

            result.AllowDuplicateSubnetNodeId = allowDuplicateSubnetNodeId

            For i = 0 To response.NetworkVariableIndex.Length - 1
                result.Add(New NetworkVariableLink(CType(variable.Network, LonNetwork), response.SubnetId(i), response.NodeId(i), String.Empty, response.NetworkVariableIndex(i)))
            Next

            Return result
        End Function

        ''' <summary>
        ''' All actions go out in one request made of parallel lists, with index i of every list
        ''' describing action i; the server applies them as one job.
        ''' </summary>
        Private Sub ModifyNetworkVariableBindings(actions As ICollection(Of NetworkVariableBindingAction)) Implements IAXCommunicationLayer.ModifyNetworkVariableBindings
            If actions.Count = 0 Then
                Return
            End If

            Dim request As New AddNetworkVariableLinkRequest
            For Each action In actions
                request.NetworkInterfaceName = CType(action.SourceIdentifier.Device.Network, AXNetwork).InterfaceName

                request.SourceDeviceHandle.Add(CType(action.SourceIdentifier.Device, AXDevice).Handle)
                request.SourceDeviceNodeId.Add(CType(action.SourceIdentifier.Device, AXDevice).NodeId)
                request.SourceDeviceSubnetId.Add(CType(action.SourceIdentifier.Device, AXDevice).SubnetId)
                request.SourceNetworkVariableIndex.Add(action.SourceIdentifier.NetworkVariableIndex)

                request.DestinationDeviceHandle.Add(CType(action.DestinationIdentifier.Device, AXDevice).Handle)
                request.DestinationDeviceNodeId.Add(CType(action.DestinationIdentifier.Device, AXDevice).NodeId)
                request.DestinationDeviceSubnetId.Add(CType(action.DestinationIdentifier.Device, AXDevice).SubnetId)
                request.DestinationNetworkVariableIndex.Add(action.DestinationIdentifier.NetworkVariableIndex)

                ' Add actions carry their own binding parameters; remove actions fill the same
                ' slots with neutral values so all lists stay the same length.
                If TypeOf action Is AddNetworkVariableBindingAction Then
                    Dim addAction = CType(action, AddNetworkVariableBindingAction)
                    request.Authenticated.Add(addAction.Parameters.Authenticated)
                    request.Priority.Add(addAction.Parameters.Priority)
                    request.ReceiveTimer.Add(addAction.Parameters.ReceiveTimer)
                    request.RepeatTimer.Add(addAction.Parameters.RepeatTimer)
                    request.Retries.Add(addAction.Parameters.Retries)
                    request.ServiceType.Add(addAction.Parameters.ServiceType)
                    request.TransmitTimer.Add(addAction.Parameters.TransmitTimer)
                ElseIf TypeOf action Is RemoveNetworkVariableBindingAction Then
                    request.Authenticated.Add(False)
                    request.Priority.Add(False)
                    request.ReceiveTimer.Add(0)
                    request.RepeatTimer.Add(0)
                    request.Retries.Add(0)
                    request.ServiceType.Add(CType(-1, NetworkVariableLinkServiceType)) 'used to set automatic parameters
                    request.TransmitTimer.Add(0)
                End If
            Next

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, AddNetworkVariableLinkSuccessResponse)
            ' With a job handle, the call blocks until the binding job completes or 60000 ms
            ' elapse.
            If Not String.IsNullOrEmpty(response.JobHandle) Then
                'Wait for the job to complete
                Dim jobManager = New Database.DatabaseJobManager(Me, response.JobHandle)
                jobManager.TimeOut = 60000 '1 minute.
                jobManager.JobName = "create binding"
                jobManager.WaitForJobToComplete()
            End If
        End Sub

        ''' <summary>
        ''' Returns the enum's default value without any query when the device has no object server
        ''' or it is not open.
        ''' </summary>
        Private Function GetDeviceState(device As AXDevice) As DeviceState Implements IAXCommunicationLayer.GetDeviceState
            Dim result As DeviceState

            'Avoid sending multiple bcp query in time.
            If device.ObjectServer IsNot Nothing Then

                If device.ObjectServer.IsOpen Then
                    ' Both transactions run under the inherited lock, so no other transaction
                    ' sharing that lock can interleave between the database check and the device
                    ' query.
                    SyncLock TransactionLockingObject

                        Try
                            ' Get the device state from the server.
                            Dim dbrequest As New Database.GetDeviceStateRequest
                            dbrequest.DeviceHandle = device.Handle

                            Dim transaction = Me.CreateTransaction(dbrequest)
                            transaction.Execute()

                            Dim dbresponse = CType(transaction.ResponseObject, Database.GetDeviceStateSuccessResponse)
                            ' An offline device in the database short-circuits to
                            ' CannotCommunicateWithDevice, sparing a live query that could not
                            ' succeed.
                            If dbresponse.State = Database.DatabaseDeviceState.Offline Then
                                result = DeviceState.CannotCommunicateWithDevice
                                Return result
                            End If

                            ' Get the device state of the device.
                            Dim request As New GetDeviceStateRequest
                            request.DeviceHandle = device.Handle
                            request.DeviceNodeId = device.NodeId
                            request.DeviceSubnetId = device.SubnetId
                            request.NetworkInterfaceName = CType(device.Network, AXNetwork).InterfaceName
                            ' The device query is synchronous, so the state returned is read live
                            ' from the device rather than from the server database.
                            request.IsSynchronous = True

                            transaction = Me.CreateTransaction(request)
                            transaction.Execute()

                            ' The node state is assigned straight to the result, relying on
                            ' implicit conversion between the two state types.
                            Dim response = CType(transaction.ResponseObject, GetDeviceStateSuccessResponse)
                            'Convert the bcp state to v2 device state WARNING must match the referential
                            result = response.NodeState

                        Catch ex As Exception

                            ' The exception is rethrown unchanged; leaving the SyncLock releases
                            ' the lock.
                            Throw
                        End Try

                    End SyncLock
                End If

            End If
            Return result
        End Function

        ''' <summary>
        ''' Sends one explicit message and wraps the reply; the returned message is typed Read and
        ''' carries the response's code and data.
        ''' </summary>
        Private Function SendDeviceMessage(device As AXDevice, message As ExplicitMessage) As ExplicitMessage Implements IAXCommunicationLayer.SendDeviceMessage
            Dim request As New SendExplicitMessageRequest
            request.DeviceHandle = device.Handle
            request.DeviceNodeId = device.NodeId
            request.DeviceSubnetId = device.SubnetId
            request.MessageCode = message.Code
            request.NetworkInterfaceName = CType(device.Network, AXNetwork).InterfaceName
            request.MessageData = message.Data
            ' Both acknowledged and request-response services ask the server for a reply; any
            ' other service type sends without one.
            request.RequestResponse = message.ServiceType = ExplicitMessageServiceType.Acknowledged OrElse message.ServiceType = ExplicitMessageServiceType.RequestResponse

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, SendExplicitMessageSuccessResponse)

            Return New ExplicitMessage(ExplicitMessageType.Read, CType(response.MessageCode, ExplicitMessageCode), response.MessageData)
        End Function

        Private Function CreateMessageTagMonitor(device As AXDevice, messageTagName As String, messageCode As Integer) As MessageTagMonitor Implements IAXCommunicationLayer.CreateMessageTagMonitor
            ' Only builds the monitor object; no request is sent here.
            Return New BcpMessageTagMonitor(device, messageTagName, messageCode)
        End Function

        Private Sub CommissionDevice(device As AXDevice, neuronId As String, programId As ProgramIdInfo) Implements IAXCommunicationLayer.CommissionDevice
            Dim request As New CommissionDeviceRequest
            request.DeviceHandle.Add(device.Handle)
            'This parameter is linked to the additional function in the tab advanced
            'and allow to remove every aliases if true.
            request.ClearALiasTable = False
            request.VerifyAndUnbindNv = False
            ' An empty or null neuron id falls back to the id the device already holds.
            If String.IsNullOrEmpty(neuronId) Then
                request.NeuronId.Add(device.NeuronId)
            Else
                request.NeuronId.Add(neuronId)
            End If

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, CommissionDeviceSuccessResponse)

            If Not String.IsNullOrEmpty(response.JobHandle) Then
                'Wait for the job to complete
                Dim jobManager = New Database.DatabaseJobManager(Me, response.JobHandle)
                ' The call blocks until the commissioning job completes or 90000 ms elapse.
                jobManager.TimeOut = 90000 '1 minutes and 30 seconds
                jobManager.JobName = "commission device"
                jobManager.WaitForJobToComplete()
            End If
        End Sub

        Private Sub RenameSlot(device As AXDevice, programmaticName As String, displayName As String) Implements IAXCommunicationLayer.RenameSlot
            Dim request As New Database.RenameSlotRequest
            request.DisplayNames.Add(displayName)
            ' The handle is a query string followed by "|" and the device handle, so the slot is
            ' found by its programmatic name under that device. For the name nvoX it reads
            ' "bql:select handle from baja:Component where name='nvoX'|" followed by the handle.
            request.Handles.Add("bql:select handle from baja:Component where name='" & programmaticName & "'|" & device.Handle)

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()
        End Sub

        Private Sub RenameNetworkVariableSlot(networkVariable As AXNetworkVariable, displayName As String) Implements IAXCommunicationLayer.RenameNetworkVariableSlot
            Dim request As New Database.RenameSlotRequest
            request.DisplayNames.Add(displayName)
            ' The network variable slot is located by its nvIndex property under the owning
            ' device, using the same query-plus-"|"-plus-handle form.
            request.Handles.Add("bql:select handle from lonworks:NetworkVariable where nvProps.nvIndex='" & networkVariable.Index & "'|" & CType(networkVariable.Device, AXDevice).Handle)
            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()
        End Sub

        Private Sub LoadDeviceContentsFromServer(device As AXDevice) Implements IAXCommunicationLayer.LoadDeviceContentsFromServer
            'Use the new bcp3 getDeviceTemplate that export the actual configuration of the device
            Dim request As New GetDeviceTemplateRequest
            request.DeviceHandle = device.Handle
            request.DeviceNodeId = device.NodeId
            request.DeviceSubnetId = device.SubnetId
            request.NetworkInterfaceName = CType(device.Network, AXNetwork).InterfaceName
            ' The template is generated from file, and the device is initialized from its XML
            ' before the template is registered.
            request.GenerationMode = GetDeviceTemplateRequest.TemplateGenerationMode.FromFile

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, GetDeviceTemplateSuccessResponse)
            ' The device initializes first, so the device is already populated from the template
            ' before the template becomes available to other networks.
            device.InitializeFromDeviceTemplate(response.XmlTemplate)

            'newly added xml template is automatically made available to all networks.
            'This is used to handle dynamic types
            LonXmlDeviceTemplateManager.RegisterTemplate(response.XmlTemplate, True, response.XmlTemplateName)
        End Sub

        Private Function ReadDatabaseFile(databaseFile As AXDatabaseFile) As Byte() Implements IAXCommunicationLayer.ReadDatabaseFile
            'Request the reading of a file from the database
            Dim request As New ReadFileRequest
            ' The path is built from the owning container; see GetFullDatabaseFileName.
            request.FileName = GetFullDatabaseFileName(CType(databaseFile.Owner, IDatabaseFileContainer), databaseFile.Name)
            Dim transaction = CreateTransaction(request)

            '2 minutes timeout to get the file
            transaction.TimeOut = 120
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, ReadFileSuccessResponse)
            Return response.Data
        End Function

        Private Sub WriteDatabaseFile(databaseFile As AXDatabaseFile, data As Byte()) Implements IAXCommunicationLayer.WriteDatabaseFile
            Dim request As New WriteFileRequest
            request.FileName = GetFullDatabaseFileName(CType(databaseFile.Owner, IDatabaseFileContainer), databaseFile.Name)
            request.Data = data

            ' The timeout is 30 plus one unit per 20480 bytes, with the division done before the
            ' addition. A 1,000,000-byte file gives 30 + 48.83, rounded to 79; a null array gives
            ' 30.
            Dim transaction = Me.CreateTransaction(request)
            'WARNING timeout must be refreshed before trying to send any
            transaction.TimeOut = CType(30 + If(data Is Nothing, 0, data.Length) / 20480, Integer)
            transaction.Execute()
        End Sub

        ''' <summary>
        ''' Lists the owner's directory by passing an empty file name, and adds each returned file
        ''' by name only.
        ''' </summary>
        Private Sub LoadDatabaseFileList(owner As IDatabaseFileContainer) Implements IAXCommunicationLayer.LoadDatabaseFileList
            Dim request As New ListFilesAndFoldersRequest
            request.DirectoryPath = GetFullDatabaseFileName(owner, String.Empty)
            Dim transaction = Me.CreateTransaction(request)
            Try
                transaction.Execute()

                Dim response = CType(transaction.ResponseObject, ListFilesAndFoldersSuccessResponse)

                For Each foundFile In response.Files
                    ' The path is stripped to its file name so the entry matches names used
                    ' elsewhere for this owner.
                    owner.DatabaseFiles.FastAdd(New AXDatabaseFile(owner, IO.Path.GetFileName(foundFile)))
                Next
            Catch ex As DatabaseTransactionException
                ' A missing directory simply means the owner has no files; any other database
                ' error propagates.
                If ex.ErrorCode <> DatabaseResponseCode.DatabaseDirectoryDoesNotExist Then
                    Throw
                End If
            End Try
        End Sub

        Private Sub RemoveDatabaseFile(owner As IDatabaseFileContainer, fileName As String) Implements IAXCommunicationLayer.RemoveDatabaseFile
            ' Remove the file from the database
            Dim request As New DeleteFileAndFolderRequest

            ' A name the owner does not list is sent to the server as a path exactly as given, not
            ' prefixed with the owner's directory.
            If owner.DatabaseFiles.Contains(fileName) Then
                request.FileName = GetFullDatabaseFileName(owner, fileName)
            Else
                'WARNING some scripts does not always use the right slot to remove it 
                request.FileName = fileName
            End If
            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            ' The local list is updated only after the server delete succeeded, and only if it
            ' holds an entry with that name.
            Dim databaseFile = owner.DatabaseFiles(fileName)

            If databaseFile IsNot Nothing Then
                owner.DatabaseFiles.Remove(databaseFile)
            End If
        End Sub

        ''' <summary>
        ''' Builds a backslash-separated server path from the owner's location plus the file name.
        ''' For a device with handle H and file a.bin this gives "H\a.bin"; for a LonMark object it
        ''' is "H\" plus the object's programmatic name, then the file name.
        ''' </summary>
        Private Function GetFullDatabaseFileName(owner As IDatabaseFileContainer, filename As String) As String
            Dim parentDirectory As String

            ' Device and network owners are checked separately, each using its own handle as the
            ' directory.
            If TypeOf (owner) Is AXDevice Then
                parentDirectory = CType(owner, AXDevice).Handle
            ElseIf TypeOf (owner) Is AXLonMarkObject Then
                parentDirectory = CType(CType(owner, AXLonMarkObject).Device, AXDevice).Handle & "\" & CType(owner, AXLonMarkObject).ProgrammaticName
            ElseIf TypeOf (owner) Is AXNetwork Then
                parentDirectory = CType(owner, AXNetwork).Handle
            Else
                ' Any other owner type falls back to the shared system file directory.
                parentDirectory = BcpSystemDirectory & "\" & BcpDatabaseFileDirectory
            End If

            ' An empty name returns the directory itself, which is how the file listing call
            ' addresses a whole folder.
            If String.IsNullOrEmpty(filename) Then
                Return parentDirectory
            Else
                Return parentDirectory & "\" & filename
            End If
        End Function

        ''' <summary>
        ''' This layer imposes no file size limit of its own; the only bound is the Integer range.
        ''' </summary>
        Private Function GetMaximumDatabaseFileSize() As Integer Implements IAXCommunicationLayer.GetMaximumDatabaseFileSize
            Return Int32.MaxValue 'WARNING die if timeout exception is larger (can  occur if transmit failure occurs)
        End Function

        Private Sub ReadFtpDataFromDevice(device As AXDevice, transfer As FileTransfer) Implements IAXCommunicationLayer.ReadFtpDataFromDevice
            'Read the FTP data from the device
            Dim count As Integer = CType(Math.Ceiling(transfer.ReadBufferLength / 65520), Integer)
            ' The buffer is allocated once at full size and each chunk is copied into place. A
            ' zero length gives zero chunks and an empty array.
            Dim bufferRead(transfer.ReadBufferLength - 1) As Byte

            For i = 0 To count - 1
                Dim request As New ReadFtpRequest
                ' Chunks are at most 65520 bytes. For 100000 bytes there are two: 65520 from
                ' StartPosition, then 34480 from StartPosition + 65520.
                request.BufferLength = Math.Min(65520, transfer.ReadBufferLength - (65520 * i))
                request.DeviceHandle = device.Handle
                request.DeviceNodeId = device.NodeId
                request.DeviceSubnetId = device.SubnetId
                request.FileIndex = transfer.FileIndex
                request.NetworkInterfaceName = CType(device.Network, AXNetwork).InterfaceName
                request.StartPosition = transfer.StartPosition + (65520 * i)

                Dim transaction = Me.CreateTransaction(request)
                ' The timeout is the default or one unit per 100 bytes of the chunk, whichever is
                ' larger; a full 65520-byte chunk gives 655.
                transaction.TimeOut = CType(Math.Max(Me.DefaultTimeOut, request.BufferLength / 100), Integer)
                transaction.Execute()

                Dim response = CType(transaction.ResponseObject, ReadFtpSuccessResponse)
                ' The copy uses the length actually returned, so a shorter reply leaves the rest
                ' of that chunk zero-filled.
                Array.Copy(response.Data, 0, bufferRead, 65520 * i, response.Data.Length)
            Next

            ' The buffer is assigned only after every chunk has been read, so an exception
            ' part-way leaves transfer.Data unchanged.
            transfer.Data = bufferRead
        End Sub

        ''' <summary>
        ''' Writes transfer.Data in the same 65520-byte chunks as the read, each at its own offset
        ''' from StartPosition and each in its own transaction.
        ''' </summary>
        Private Sub WriteFtpDataToDevice(device As AXDevice, transfer As FileTransfer) Implements IAXCommunicationLayer.WriteFtpDataToDevice
            'Write the FTP data to the device
            Dim count As Integer = CType(Math.Ceiling(transfer.DataLength / 65520), Integer)
            For i = 0 To count - 1
                Dim request As New WriteFtpRequest
                ' The last chunk takes only the remaining bytes; for 100000 bytes the second slice
                ' starts at 65520 and is 34480 long.
                request.Data = ArrayTools.GetRange(Of Byte)(transfer.Data, 65520 * i, Math.Min(65520, (transfer.DataLength - (65520 * i))))
                request.DeviceHandle = device.Handle
                request.DeviceNodeId = device.NodeId
                request.DeviceSubnetId = device.SubnetId
                request.FileIndex = transfer.FileIndex
                request.NetworkInterfaceName = CType(device.Network, AXNetwork).InterfaceName
                request.StartPosition = transfer.StartPosition + (65520 * i)

                Dim transaction = Me.CreateTransaction(request)
                ' Same per-chunk timeout rule as the read path, based on the slice length.
                transaction.TimeOut = CType(Math.Max(Me.DefaultTimeOut, request.Data.Length / 100), Integer)
                transaction.Execute()
            Next
        End Sub

        ''' <summary>
        ''' A fixed answer table; what this layer supports does not depend on the connected server.
        ''' </summary>
        Private Function IsServerFeatureSupported(feature As ServerFeature) As Boolean Implements IAXCommunicationLayer.IsServerFeatureSupported
            Select Case feature
                Case ServerFeature.NetworkVariableChangeName
                    Return True
                Case ServerFeature.ConfigurationPropertyChangeFormat
                    Return False
                Case ServerFeature.NetworkVariableChangeFormat
                    Return False
                Case ServerFeature.NetworkVariableChangeType
                    Return True
                Case ServerFeature.NetworkVariableChangeNonStandardType
                    Return True
                Case ServerFeature.NetworkVariableChangeTypeOffline
                    Return True
                Case ServerFeature.Transactions
                    Return False
                Case ServerFeature.MultipleThreadOperations
                    Return True
                Case Else
                    ' Any feature not listed above is reported as unsupported.
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Custom properties are always available here; they are stored as object values under the
        ''' device.
        ''' </summary>
        Private Function IsCustomPropertiesSupported() As Boolean Implements IAXCommunicationLayer.IsCustomPropertiesSupported
            Return True
        End Function

        Private Function GetCustomPropertyValue(device As AXDevice, name As String) As String Implements IAXCommunicationLayer.GetCustomPropertyValue
            Dim request As New GetObjectValueRequest
            request.ObjectHandle = device.Handle
            ' Custom properties live under the device handle at the path "BcpParameters/" followed
            ' by the name; the setter below uses the same path.
            request.ObjectPath = "BcpParameters/" & name

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()

            Dim response = CType(transaction.ResponseObject, GetObjectValueSuccessResponse)

            Return response.Value
        End Function

        Private Sub SetCustomPropertyValue(device As AXDevice, name As String, value As String) Implements IAXCommunicationLayer.SetCustomPropertyValue
            Dim request As New SetObjectValueRequest
            request.ObjectHandle = device.Handle
            request.ObjectPath = "BcpParameters/" & name
            request.Value = value

            Dim transaction = Me.CreateTransaction(request)
            transaction.Execute()
        End Sub

        ''' <summary>
        ''' Returns the user held by the base manager; no request is sent.
        ''' </summary>
        Public Function GetUserInfo() As BcpUser Implements IConnection.GetUserInfo
            Return Me.User
        End Function

#End Region

#Region "Event Handlers"
        Protected Overrides Sub OnConnectionLost(e As EventArgs)
            ' The base handling runs first, so subscribers to the interface event are told only
            ' after the manager has processed the loss.
            MyBase.OnConnectionLost(e)

            ' Inform the parent object that we have lost the connection.
            RaiseEvent ConnectionLost(Me, e)
        End Sub
#End Region
    End Class

End Namespace
