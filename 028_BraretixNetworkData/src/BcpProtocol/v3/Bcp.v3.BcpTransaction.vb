Imports Braretix.Shared.Runtime

Namespace BcpProtocol.v3

    Public MustInherit Class BcpTransaction

        ' Members
        Private m_Stream As Net.Sockets.NetworkStream
        Private m_CommunicationManager As BcpCommunicationManager
        Private m_RequestObject As Object
        Private m_ResponseObject As Object
        Private m_ResponseDataLength As Integer
        Private m_TimeOut As Integer
        

        ''' <summary>
        ''' Gets the communication manager that is used for the current connection to the server.
        ''' </summary>
        ''' <value>A BcpCommunicationManager object.</value>
        ''' <returns>A BcpCommunicationManager object.</returns>
        Protected ReadOnly Property CommunicationManager As BcpCommunicationManager
            Get
                Return m_CommunicationManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the network stream to send and receive data through the network.
        ''' </summary>
        ''' <value>A NetworkStream object.</value>
        ''' <returns>A NetworkStream object.</returns>
        Public ReadOnly Property Stream As Net.Sockets.NetworkStream
            Get
                Return m_Stream
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the object describing the information to send with the transaction.
        ''' </summary>
        ''' <value>An object defining the request information.</value>
        ''' <returns>An object defining the request information.</returns>
        Public Property RequestObject As Object
            Get
                Return m_RequestObject
            End Get
            Set(value As Object)
                m_RequestObject = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the object that represent the response received from the server.
        ''' </summary>
        ''' <value>An object defining the response information.</value>
        ''' <returns>An object defining the response information.</returns>
        Public ReadOnly Property ResponseObject As Object
            Get
                Return m_ResponseObject
            End Get
        End Property

        ''' <summary>
        ''' Gets the length of the response data received from the server.
        ''' </summary>
        ''' <value>The length of the raw data received from the server.</value>
        ''' <returns>The length of the raw data received from the server.</returns>
        Public ReadOnly Property ResponseDataLength As Integer
            Get
                Return m_ResponseDataLength
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the timeout duration for the transaction expressed in seconds.
        ''' </summary>
        ''' <value>The desired duration in seconds</value>
        ''' <returns>The current duration in seconds</returns>
        Public Property TimeOut As Integer
            Get
                Return m_TimeOut
            End Get
            Set(value As Integer)
                m_TimeOut = value
            End Set
        End Property


        ''' <summary>
        ''' Initializes a new instance of the BcpTransaction class.
        ''' </summary>
        ''' <param name="communicationManager">A valid BcpCommunicationManager object.</param>
        ''' <param name="stream">The network stream to send and receive data through the network.</param>
        Public Sub New(communicationManager As BcpCommunicationManager, stream As Net.Sockets.NetworkStream)
            Me.New(communicationManager, stream, Nothing)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the BcpTransaction class.
        ''' </summary>
        ''' <param name="communicationManager">A valid BcpCommunicationManager object.</param>
        ''' <param name="stream">The network stream to send and receive data through the network.</param>
        ''' <param name="requestObject">An object defining the request to send to the server.</param>
        Public Sub New(communicationManager As BcpCommunicationManager, stream As Net.Sockets.NetworkStream, requestObject As Object)
            m_CommunicationManager = communicationManager
            m_Stream = stream
            m_RequestObject = requestObject
            m_TimeOut = CommunicationManager.DefaultTimeOut
        End Sub

        ''' <summary>
        ''' Creates a transaction message in byte format, reserves some space within the incoming
        ''' thread to make sure that the response is not processed as a generic incoming message and
        ''' then sends the message through the connection.
        ''' </summary>        
        Public Overridable Function Execute() As Boolean
            Dim request() As Byte
            Dim outgoingMessage As BcpOutgoingMessage
            Dim responseMessage As BcpIncomingMessage

            ' Make sure we are connected

            If Not m_CommunicationManager.Connected Then
                Throw New BcpConnectionLostException()
            End If

            ' Encode the request into a byte array.
            request = EncodeRequest()

            ' Lock the communication stream to prevent inter-thread conflicts.

            SyncLock m_CommunicationManager.TransactionLockingObject
                ' Create the outgoing message and send it.

                outgoingMessage = New BcpOutgoingMessage(CommunicationManager.GetNextSequenceNumber, Stream)

                outgoingMessage.Data.Payload = request
                CommunicationManager.ReserveIncomingMessageAsTransactionResponse(outgoingMessage.Data.SequenceNumber)

                outgoingMessage.Execute()
            End SyncLock

            ' Wait for the incoming message response.
            responseMessage = Nothing

            responseMessage = CommunicationManager.WaitForMessageResponse(outgoingMessage.Data.SequenceNumber, m_TimeOut * 1000)

            ' We have received our response: analyze it.
            If responseMessage Is Nothing Then
                Throw New BcpTransactionException("An error occurred while reading response from the server: Timeout expired.")
            End If

            m_ResponseDataLength = responseMessage.Data.Payload.Length

            Return DecodeResponse(responseMessage.Data.Payload)
        End Function

        ''' <summary>
        ''' Encodes the request object as a byte array.
        ''' </summary>
        ''' <returns>An array of bytes containing the request object.</returns>
        Protected Overridable Function EncodeRequest() As Byte()
            Dim serviceClass As BcpServiceClass

            If m_RequestObject Is Nothing Then
                Throw New InvalidOperationException("The RequestObject must be assigned to a valid and non null request object.")
            End If

            If Not m_RequestObject.[GetType].IsDefined(GetType(ServiceClassAttribute), True) Then
                Throw New InvalidOperationException("The RequestObject must define a ServiceClass attribute.")
            End If

            serviceClass = CType(m_RequestObject.GetType.GetCustomAttributes(GetType(ServiceClassAttribute), True)(0), ServiceClassAttribute).ServiceClass

            If serviceClass = BcpServiceClass.Database Then
                Return EncodeDatabaseRequest()
            Else
                Return EncodeFieldBusRequest()
            End If
        End Function


        ''' <summary>
        ''' When overriden in a derived class, encodes the request object as a byte array with a BCP 
        ''' field bus class header.
        ''' </summary>
        ''' <returns>An array of bytes containing the request object.</returns>
        Protected MustOverride Function EncodeFieldBusRequest() As Byte()

        ''' <summary>        
        ''' Encodes the request object as a byte array with a BCP Database class header.
        ''' </summary>
        ''' <returns>An array of bytes containing the request object.</returns>
        Protected Overridable Function EncodeDatabaseRequest() As Byte()
            Dim result(), payload() As Byte
            Dim dataType As Database.DatabaseServiceType

            If Not m_RequestObject.[GetType].IsDefined(GetType(Database.DatabaseServiceAttribute), True) Then
                Throw New InvalidOperationException("The RequestObject must define a DatabaseService attribute.")
            End If

            dataType = CType(m_RequestObject.[GetType].GetCustomAttributes(GetType(Database.DatabaseServiceAttribute), True)(0), Database.DatabaseServiceAttribute).DatabaseService
            payload = EncodeObject(m_RequestObject)

            ReDim result(payload.Length + 8 - 1)

            [Shared].Tools.BinaryConverter.PutBytes(1, result, 0, [Shared].Tools.Endianness.BigEndian)
            [Shared].Tools.BinaryConverter.PutBytes(CInt(dataType), result, 4, [Shared].Tools.Endianness.BigEndian)

            Array.Copy(payload, 0, result, 8, payload.Length)

            Return result
        End Function

        ''' <summary>
        ''' Decodes the response returned by a BCP network transaction.
        ''' </summary>
        ''' <param name="data">An array of bytes containing the response object.</param>        
        ''' <remarks></remarks>
        Protected Overridable Function DecodeResponse(ByVal data() As Byte) As Boolean
            Dim dataType As BcpServiceClass

            dataType = CType([Shared].Tools.BinaryConverter.ToInt32(data, 0, [Shared].Tools.Endianness.BigEndian), BcpServiceClass)

            If dataType = BcpServiceClass.Database Then
                Return DecodeDatabaseResponse(data)
            Else
                Return DecodeFieldBusResponse(data)
            End If
        End Function

        ''' <summary>
        ''' When overriden in a derived class, decodes the response returned by a BCP network transaction
        ''' which has a field bus class header.
        ''' </summary>
        ''' <param name="data">An array of bytes containing the response object.</param>
        ''' <returns>True if the decoding of the response succeeds, false otherwise.</returns>
        ''' <remarks></remarks>
        Protected MustOverride Function DecodeFieldBusResponse(ByVal data() As Byte) As Boolean

        Protected Sub SetResponseObject(responseObject As Object)
            m_ResponseObject = responseObject
        End Sub

        ''' <summary>
        ''' Decodes the response returned by a BCP network transaction.
        ''' </summary>
        ''' <param name="data">An array of bytes containing the response object.</param>
        ''' <returns>True if the decoding of the response succeeds, false otherwise.</returns>
        ''' <remarks></remarks>
        Protected Overridable Function DecodeDatabaseResponse(ByVal data() As Byte) As Boolean
            Dim objectData() As Byte
            Dim responseCode As Database.DatabaseResponseCode
            Dim responseObject As Database.DatabaseErrorResponse

            ReDim objectData(data.Length - 8 - 1)

            Array.Copy(data, 8, objectData, 0, objectData.Length)

            responseCode = CType([Shared].Tools.BinaryConverter.ToInt32(data, 8, [Shared].Tools.Endianness.BigEndian), Database.DatabaseResponseCode)

            If responseCode = Database.DatabaseResponseCode.Success Then
                DecodeSuccessfulResponse(objectData)
                Return True
            Else
                DecodeDatabaseFailureResponse(objectData)

                responseObject = DirectCast(Me.ResponseObject, Database.DatabaseErrorResponse)

                If responseObject.ResponseCode = Database.DatabaseResponseCode.TimeOut Then
                    Throw New BcpTransactionTimeOutException("The transaction has timed out.")
                ElseIf responseObject.ResponseCode = Database.DatabaseResponseCode.ResourceBusy Then
                    Throw New Database.ResourceUsedException("The resource is already in use.")
                Else
                    Throw New Database.DatabaseTransactionException("An error occured while executing the transaction. The error was: " & responseObject.ResponseCode.ToString, responseObject.ResponseCode, Nothing, responseObject)
                End If
            End If
        End Function

        Private Sub DecodeDatabaseFailureResponse(ByVal objectBytes() As Byte)
            Dim failureTypeAttributes() As Object

            failureTypeAttributes = m_RequestObject.[GetType].GetCustomAttributes(GetType(Database.DatabaseErrorObjectTypeAttribute), True)

            If failureTypeAttributes.Length = 0 Then
                Throw New InvalidOperationException("The RequestObject must define the DatabaseErrorObjectType attribute to specify the type of object to use for failure requests.")
            End If

            m_ResponseObject = DecodeObject(DirectCast(failureTypeAttributes(0), Database.DatabaseErrorObjectTypeAttribute).ObjectType, objectBytes)
        End Sub

        Protected Sub DecodeSuccessfulResponse(ByVal objectBytes() As Byte)
            Dim successTypeAttributes() As Object

            successTypeAttributes = m_RequestObject.[GetType].GetCustomAttributes(GetType(SuccessObjectTypeAttribute), True)

            If successTypeAttributes.Length = 0 Then
                Throw New InvalidOperationException("The RequestObject must define the DatabaseSuccessObjectType attribute to specify the type of object to use for successful requests.")
            End If

            m_ResponseObject = DecodeObject(DirectCast(successTypeAttributes(0), SuccessObjectTypeAttribute).ObjectType, objectBytes)
        End Sub


        Protected MustOverride Function EncodeObject(ByVal objectToEncode As Object) As Byte()
        Protected MustOverride Function DecodeObject(ByVal objectType As Type, ByVal data() As Byte) As Object

    End Class

End Namespace
