Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Networking
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Reads an IP2ModbusDeviceResource from JSON, using the names and paths set by
    ''' IP2ModbusDeviceResourceJsonAttributeProvider. The heartbeat point is resolved after the
    ''' other properties are read, so Points is already filled. The attached network is resolved
    ''' when the root reader raises EndRead, because only then are all network resources in the file
    ''' read.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2ModbusDeviceResourceJsonAttributeProvider))>
    Public Class IP2ModbusDeviceResourceJsonReader
        Inherits IPResourceJsonReader

        '/////////////////////////////////////////////////////////////////////////
        ' Member variables
        '/////////////////////////////////////////////////////////////////////////

        ' The root reader and the key of the attached RS-485 network so that it may be resolved when the JSON file has been parsed completely
        Private m_RootReader As ObjectReader = Nothing
        ''' <summary>
        ''' Nothing means no network entry has been read, so IP address and port are read normally.
        ''' An empty string also lets them be read, but it resolves AttachedNetwork to -1 rather
        ''' than leaving it unchanged.
        ''' </summary>
        Private m_AttachedNetworkKey As String = Nothing

        Public Sub New()
        End Sub

        '/////////////////////////////////////////////////////////////////////////
        ' Properties
        '/////////////////////////////////////////////////////////////////////////
        Public Shadows Property ObjectToRead As Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource
            Get
                Return DirectCast(MyBase.ObjectToRead, Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource)
            End Get
            Set(ByVal value As Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        '/////////////////////////////////////////////////////////////////////////
        ' Methods
        '/////////////////////////////////////////////////////////////////////////

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            Return GetType(Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Runs at the start of every read. It hooks the current root reader, so the network is
        ''' resolved once per read.
        ''' </summary>
        Protected Overrides Sub OnBeginRead()
            MyBase.OnBeginRead()

            ' No network entry has been read yet for this object
            m_AttachedNetworkKey = Nothing

            ' Make sure our local state has the correct root reader reference and event handlers to perform the network resolution
            SetRootReader(RootNode)

        End Sub

        ''' <summary>
        ''' The result for IP address and port depends on m_AttachedNetworkKey when this is called.
        ''' If the network entry has not been read yet, the key is still Nothing and both are read.
        ''' </summary>
        Protected Overrides Function ShouldReadProperty(ByVal prop As ObjectProperty) As Boolean
            Select Case True
                Case prop Is Me.ObjectToRead.HeartbeatPoint           ' The heartbeat point must be resolved once we have read the points collections
                    Return False

                Case prop Is Me.ObjectToRead.IPAddress
                    ' A non-empty network key means the device sits on an RS-485 network. Its IP
                    ' address and port are then left as they are.
                    Return String.IsNullOrEmpty(m_AttachedNetworkKey)

                Case prop Is Me.ObjectToRead.IPPort
                    Return String.IsNullOrEmpty(m_AttachedNetworkKey)

                Case Else
                    Return MyBase.ShouldReadProperty(prop)

            End Select
        End Function

        ''' <summary>
        ''' The base read must come first, because the heartbeat lookup searches Points, which is
        ''' filled during that read.
        ''' </summary>
        Protected Overrides Sub ReadPropertiesFromJObject(ByVal node As JContainer)
            MyBase.ReadPropertiesFromJObject(node)

            ' Take care of the heartbeat point
            ReadHeartbeatPointFromJObject(node)
        End Sub

        Protected Overrides Sub ReadPropertyFromJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)

            Select Case True
                ' This only stores the key. Turning it into an index waits for the root EndRead,
                ' because the network resource may appear later in the file.
                Case prop Is Me.ObjectToRead.AttachedNetwork
                    ReadAttachedNetworkFromJObject(node)

                Case prop Is Me.ObjectToRead.Int16ByteOrdering
                    ReadInt16ByteOrderingFromJObject(node)

                Case prop Is Me.ObjectToRead.Int32ByteOrdering
                    ReadInt32ByteOrderingFromJObject(node)

                Case prop Is Me.ObjectToRead.Int64ByteOrdering
                    ReadInt64ByteOrderingFromJObject(node)

                Case prop Is Me.ObjectToRead.FloatByteOrdering
                    ReadFloatByteOrderingFromJObject(node)

                Case prop Is Me.ObjectToRead.DoubleByteOrdering
                    ReadDoubleByteOrderingFromJObject(node)

                Case prop Is Me.ObjectToRead.Points
                    ReadPointsFromJObject(node)

                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)

            End Select

        End Sub

        ''' <summary>
        ''' The JSON holds the heartbeat point's key, but HeartbeatPoint stores the matching point's
        ''' Id.
        ''' </summary>
        Private Sub ReadHeartbeatPointFromJObject(ByVal node As JContainer)
            Dim jptr As String = Me.AttributeResolver.GetJsonPropertyName(Me.ObjectToRead.HeartbeatPoint)
            Dim heartbeatPointKey As String = Nothing

            If (JsonTools.ReadIfAvailable(Of String)(node, jptr, heartbeatPointKey)) Then
                ' Compare the heartbeat point's key to resolve the heartbeat point instance

                Dim modbusPoint As IP2ModbusPoint = _
                    DirectCast(DirectCast(Me.ObjectToRead, ICollectionElementKeyProvider).GetElementFromKey(Me.ObjectToRead.Points.Value, heartbeatPointKey), IP2ModbusPoint)

                ' An unknown key, or a missing entry, leaves HeartbeatPoint unchanged.
                If (modbusPoint IsNot Nothing) Then
                    Me.ObjectToRead.HeartbeatPoint.FastSetValue(modbusPoint.Id.Value)
                End If

            End If
        End Sub

        ''' <summary>
        ''' The JSON pointer is path plus name. With the provider's attributes this is "address" and
        ''' "network", giving "address.network".
        ''' </summary>
        Private Sub ReadAttachedNetworkFromJObject(ByVal node As JContainer)

            ' Save the network identifier to find it later
            ' The attachedNetwork property is not a resource: use the JSON path to overcome this
            Dim networkJsonPointer As String = String.Format("{0}.{1}", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.AttachedNetwork), Me.AttributeResolver.GetJsonPropertyName(Me.ObjectToRead.AttachedNetwork))
            Dim networkKey As String = Nothing

            ' If the entry is absent, the stored key is left unchanged.
            If (JsonTools.ReadIfAvailable(Of String)(node, networkJsonPointer, networkKey)) Then
                m_AttachedNetworkKey = networkKey
            End If
        End Sub

        ''' <summary>
        ''' If the key is Nothing, AttachedNetwork is not touched. An empty key writes -1. A key
        ''' matching no network writes 0. A match writes its Index + 1.
        ''' </summary>
        Private Sub ReadAttachedNetworkFromKey()
            ' Read using the resource key and resolve the index in the configuration to save it
            ' The network index is saved with 1 as default instead of 0: increment, or set to 0 is network could not be resolved
            If m_AttachedNetworkKey IsNot Nothing Then

                Dim networkIndex As Integer = -1

                If Not String.IsNullOrEmpty(m_AttachedNetworkKey) Then
                    ' Keys are compared without regard to case. If several networks share a key,
                    ' the first one returned wins.
                    Dim attachedNetwork As IP2ModbusRS485NetworkResource = _
                        ObjectToRead.ResourceManager.GetResources(Of IP2ModbusRS485NetworkResource)(True).FirstOrDefault(Function(r) String.Equals(DirectCast(r, IIdentityKeyProvider).GetKey(), Me.m_AttachedNetworkKey, StringComparison.InvariantCultureIgnoreCase))

                    If attachedNetwork IsNot Nothing Then
                        ' For example, a network with Index 2 is stored as 3, so 0 is left free
                        ' for "not resolved".
                        networkIndex = attachedNetwork.Index + 1
                    Else
                        networkIndex = 0
                    End If
                End If

                Me.ObjectToRead.AttachedNetwork.FastSetValue(networkIndex)
            End If
        End Sub

        ''' <summary>
        ''' The pointer is the property path with "\" replaced by ".", for example
        ''' "encoding.int16-byte-ordering.byte-swap". The flag is set only when the string equals
        ''' "true", ignoring case. Any other value, or a missing entry, leaves it clear.
        ''' </summary>
        Private Sub ReadInt16ByteOrderingFromJObject(ByVal node As JContainer)

            ' Use a temporary result in which we add individual flags to properly set the value otherwise set to 0 if the data was not available
            Dim tmpByteOrdering As ModbusPointByteOrdering = 0

            ' Read the byte-swap value
            Dim byteSwapJsonPointer As String = String.Format("{0}.byte-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.Int16ByteOrdering).Replace("\", "."))
            Dim byteSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, byteSwapJsonPointer, byteSwapValue) Then

                If String.Equals(byteSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.ByteSwap
                End If

            End If

            ' This is written even when no entry was found, so a missing encoding object resets
            ' the ordering to 0 and drops any earlier flags.
            Me.ObjectToRead.Int16ByteOrdering.FastSetValue(tmpByteOrdering)
        End Sub

        ''' <summary>
        ''' Int32 combines two flags. For example, byte-swap and word-swap both "true" give
        ''' ByteSwapping Or WordSwapping.
        ''' </summary>
        Private Sub ReadInt32ByteOrderingFromJObject(ByVal node As JContainer)

            ' Use a temporary result in which we add individual flags to properly set the value otherwise set to 0 if the data was not available
            Dim tmpByteOrdering As ModbusPointByteOrdering = 0

            ' Read the byte-swap value
            Dim byteSwapJsonPointer As String = String.Format("{0}.byte-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.Int32ByteOrdering).Replace("\", "."))
            Dim byteSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, byteSwapJsonPointer, byteSwapValue) Then

                If String.Equals(byteSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.ByteSwap
                End If

            End If

            ' Read the word-swap value
            Dim wordSwapJsonPointer As String = String.Format("{0}.word-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.Int32ByteOrdering).Replace("\", "."))
            Dim wordSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, wordSwapJsonPointer, wordSwapValue) Then

                If String.Equals(wordSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.WordSwap
                End If

            End If

            ' Always replaces the whole value. A flag missing from the JSON is cleared, not kept.
            Me.ObjectToRead.Int32ByteOrdering.FastSetValue(tmpByteOrdering)
        End Sub

        ''' <summary>
        ''' Int64 adds a third flag, read from "double-word-swap", to the byte and word swaps.
        ''' </summary>
        Private Sub ReadInt64ByteOrderingFromJObject(ByVal node As JContainer)

            ' Use a temporary result in which we add individual flags to properly set the value otherwise set to 0 if the data was not available
            Dim tmpByteOrdering As ModbusPointByteOrdering = 0

            ' Read the byte-swap value
            Dim byteSwapJsonPointer As String = String.Format("{0}.byte-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.Int64ByteOrdering).Replace("\", "."))
            Dim byteSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, byteSwapJsonPointer, byteSwapValue) Then

                If String.Equals(byteSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.ByteSwap
                End If

            End If

            ' Read the word-swap value
            Dim wordSwapJsonPointer As String = String.Format("{0}.word-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.Int64ByteOrdering).Replace("\", "."))
            Dim wordSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, wordSwapJsonPointer, wordSwapValue) Then

                If String.Equals(wordSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.WordSwap
                End If

            End If

            ' Read the double-word-swap value
            Dim doubleWordSwapJsonPointer As String = String.Format("{0}.double-word-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.Int64ByteOrdering).Replace("\", "."))
            Dim doubleWordSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, doubleWordSwapJsonPointer, doubleWordSwapValue) Then

                If String.Equals(doubleWordSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.DoubleWordSwap
                End If

            End If

            Me.ObjectToRead.Int64ByteOrdering.FastSetValue(tmpByteOrdering)
        End Sub

        ''' <summary>
        ''' Float reads the same two flags as Int32. A double-word-swap entry is ignored here.
        ''' </summary>
        Private Sub ReadFloatByteOrderingFromJObject(ByVal node As JContainer)

            ' Use a temporary result in which we add individual flags to properly set the value otherwise set to 0 if the data was not available
            Dim tmpByteOrdering As ModbusPointByteOrdering = 0

            ' Read the byte-swap value
            Dim byteSwapJsonPointer As String = String.Format("{0}.byte-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.FloatByteOrdering).Replace("\", "."))
            Dim byteSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, byteSwapJsonPointer, byteSwapValue) Then

                If String.Equals(byteSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.ByteSwap
                End If

            End If

            ' Read the word-swap value
            Dim wordSwapJsonPointer As String = String.Format("{0}.word-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.FloatByteOrdering).Replace("\", "."))
            Dim wordSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, wordSwapJsonPointer, wordSwapValue) Then

                If String.Equals(wordSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.WordSwap
                End If

            End If

            Me.ObjectToRead.FloatByteOrdering.FastSetValue(tmpByteOrdering)
        End Sub

        ''' <summary>
        ''' Double reads the same three flags as Int64.
        ''' </summary>
        Private Sub ReadDoubleByteOrderingFromJObject(ByVal node As JContainer)

            ' Use a temporary result in which we add individual flags to properly set the value otherwise set to 0 if the data was not available
            Dim tmpByteOrdering As ModbusPointByteOrdering = 0

            ' Read the byte-swap value
            Dim byteSwapJsonPointer As String = String.Format("{0}.byte-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.DoubleByteOrdering).Replace("\", "."))
            Dim byteSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, byteSwapJsonPointer, byteSwapValue) Then

                If String.Equals(byteSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.ByteSwap
                End If

            End If

            ' Read the word-swap value
            Dim wordSwapJsonPointer As String = String.Format("{0}.word-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.DoubleByteOrdering).Replace("\", "."))
            Dim wordSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, wordSwapJsonPointer, wordSwapValue) Then

                If String.Equals(wordSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.WordSwap
                End If

            End If

            ' Read the double-word-swap value
            Dim doubleWordSwapJsonPointer As String = String.Format("{0}.double-word-swap", Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToRead.DoubleByteOrdering).Replace("\", "."))
            Dim doubleWordSwapValue As String = Nothing

            If JsonTools.ReadIfAvailable(Of String)(node, doubleWordSwapJsonPointer, doubleWordSwapValue) Then

                If String.Equals(doubleWordSwapValue, "true", StringComparison.InvariantCultureIgnoreCase) Then
                    tmpByteOrdering = tmpByteOrdering Or ModbusPointByteOrdering.DoubleWordSwap
                End If

            End If

            Me.ObjectToRead.DoubleByteOrdering.FastSetValue(tmpByteOrdering)
        End Sub

        Private Sub ReadPointsFromJObject(ByVal node As JContainer)
            ' Read the points collection using an existing helper to overcome cross-assembly references
            Dim pointReader As New IP2PointCollectionJsonReadHelper(Of IP2ModbusPoint)(Me.ObjectToRead.Points.Value)
            ' The resource itself supplies point runtime ids and generates point ids for the
            ' helper.
            pointReader.PointRuntimeIdProvider = Me.ObjectToRead
            pointReader.PointIdGenerator = Me.ObjectToRead
            pointReader.ReaderResolver = Me.ReaderResolver

            ' Points is saved only when the helper reports that points were read. Otherwise the
            ' collection is left unsaved.
            If pointReader.ReadPointsFromJObjectIfAvailable(node) Then
                Me.ObjectToRead.Points.Save()
            End If
        End Sub

        '///////////////////////////////////////////////
        ' Root reader helper methods
        '///////////////////////////////////////////////

        Private Sub SetRootReader(ByVal rootReader As ObjectReader)

            ' Skipping the same reader avoids adding the EndRead handler twice, which would
            ' resolve the network twice per read.
            If Not Object.ReferenceEquals(Me.m_RootReader, rootReader) Then
                ' Detach from the previous root first, so its EndRead no longer calls back into
                ' this reader.
                UnregisterRootReaderEventHandlers()
                Me.m_RootReader = rootReader
                RegisterRootReaderEventHandlers()
            End If

        End Sub

        Private Sub RegisterRootReaderEventHandlers()
            If Me.m_RootReader IsNot Nothing Then
                AddHandler Me.m_RootReader.EndRead, AddressOf Me.OnRootReaderEndRead
            End If
        End Sub

        Private Sub UnregisterRootReaderEventHandlers()
            If Me.m_RootReader IsNot Nothing Then
                RemoveHandler Me.m_RootReader.EndRead, AddressOf Me.OnRootReaderEndRead
            End If
        End Sub

        ''' <summary>
        ''' By the time the root raises EndRead, every resource in the file has been read, so the
        ''' network lookup can find it.
        ''' </summary>
        Private Sub OnRootReaderEndRead(ByVal sender As Object, ByVal e As EventArgs)
            ReadAttachedNetworkFromKey()

            ' Make sure that we do not keep a reference to the root reader
            ' Once the children read in parallel for performance, this should prevent duplicate resolutions
            SetRootReader(Nothing)
        End Sub

    End Class
End Namespace
