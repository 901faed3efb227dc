' Builds and parses the field-bus payload of a transaction carried over a network stream.
' EncodeFieldBusRequest reads the service and PDU type from attributes on the request object's
' type, encodes the object, and puts it after a 16-byte big-endian header. DecodeFieldBusResponse
' reads the PDU type at offset 8 and the response code at offset 16. It then decodes the bytes
' from offset 20, either through DecodeSuccessfulResponse or into the error type named by an
' attribute on the request type, which becomes the response object. One encoder and one decoder
' are shared by every instance and exposed for use outside transactions.
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus
Imports Braretix.Shared.Tools

Namespace Lon.AX.Protocol.v3

    ''' <summary>
    ''' Represents a BCP transaction embedding the LON specific information.
    ''' </summary>
    ''' <remarks>Si ça se trouve ds la spec: QID 0x 01 SVC(FIELDBUS), OD0 (Action Group), OD1 (Value Format), Len 0x00000004 (longeur du payload pour l'OID)</remarks>
    Public Class LonBcpTransaction
        Inherits BcpTransaction
        ''' <summary>
        ''' Created once per process and shared by every instance; EncodeObject and DecodeObject go
        ''' through these two objects, so the encoding rules are the same for all transactions.
        ''' </summary>
        Private Shared _BcpEncoder As Encoding.BcpEncoder = New Encoding.BcpEncoder()
        Private Shared _BcpDecoder As Encoding.BcpDecoder = New Encoding.BcpDecoder()

        Public Shared ReadOnly Property BcpEncoderInstance As Encoding.BcpEncoder
            Get
                Return _BcpEncoder
            End Get
        End Property

        ''' <summary>
        ''' Exposes the shared decoder so code outside a transaction, such as the message tag update
        ''' manager, decodes payloads with the same rules.
        ''' </summary>
        Public Shared ReadOnly Property BcpDecoderInstance As Encoding.BcpDecoder
            Get
                Return _BcpDecoder
            End Get
        End Property

        ''' <summary>
        ''' Passes Nothing as the request object; EncodeFieldBusRequest reads RequestObject's type,
        ''' so a request object must be present before a request is encoded.
        ''' </summary>
        Public Sub New(ByVal communicationManager As BcpCommunicationManager, ByVal stream As System.Net.Sockets.NetworkStream)
            Me.New(communicationManager, stream, Nothing)
        End Sub

        Public Sub New(ByVal communicationManager As BcpCommunicationManager, ByVal stream As System.Net.Sockets.NetworkStream, ByVal requestObject As Object)
            MyBase.New(communicationManager, stream, requestObject)
        End Sub


        Protected Overrides Function EncodeFieldBusRequest() As Byte()
            ' Both attributes are checked before any is read, so a missing attribute gives a clear
            ' exception instead of an index error on the GetCustomAttributes(...)(0) lookups
            ' below; inherit=True lets a base class carry them.
            If Not RequestObject.GetType().IsDefined(GetType(FieldBusServiceAttribute), True) Then
                Throw New InvalidOperationException("The RequestObject must define a FieldBusService attribute.")
            End If

            If Not RequestObject.GetType().IsDefined(GetType(PduTypeAttribute), True) Then
                Throw New InvalidOperationException("The RequestObject must define a PduType attribute.")
            End If

            ' Only the first matching attribute is used if several apply.
            Dim serviceType As Integer = DirectCast(RequestObject.GetType().GetCustomAttributes(GetType(FieldBusServiceAttribute), True)(0), FieldBusServiceAttribute).FieldBusService
            Dim pduType As PduType = DirectCast(RequestObject.GetType().GetCustomAttributes(GetType(PduTypeAttribute), True)(0), PduTypeAttribute).PduType

            Dim objectBytes As Byte() = EncodeObject(RequestObject) 'No need for a FB Encoder, will use the format BE_1,ByteStuff,BE_2
            ' The header is four big-endian Int32 fields: 0 at offset 0, 1 at offset 4, the PDU
            ' type at 8 and the service at 12. For a 10-byte encoded object the array is 26 bytes,
            ' with the object at bytes 16 to 25.
            Dim data As Byte() = New Byte(objectBytes.Length + 16 - 1) {}
            BinaryConverter.PutBytes(0, data, 0, Endianness.BigEndian)
            BinaryConverter.PutBytes(1, data, 4, Endianness.BigEndian)                          'Byte enumerations are delivered using Format 2 (big endianness)
            BinaryConverter.PutBytes(CInt(pduType), data, 8, Endianness.BigEndian)             'Same for enumeration
            BinaryConverter.PutBytes(serviceType, data, 12, Endianness.BigEndian)              'Byte enumerations are delivered using Format 2 (big endianness)
            Array.Copy(objectBytes, 0, data, 16, objectBytes.Length)
            Return data
        End Function

        Protected Overrides Function DecodeFieldBusResponse(ByVal data As Byte()) As Boolean
            ' The response layout differs from the request: the response code sits at offset 16
            ' and the object at 20, so a response must be at least 20 bytes for both reads.
            Dim pduType As PduType = CType(BinaryConverter.ToInt32(data, 8, Endianness.BigEndian), PduType)
            Dim responseCode As FieldBusResponseCode = CType(BinaryConverter.ToInt32(data, 16, Endianness.BigEndian), FieldBusResponseCode)

            ' Only UnconfirmedRequest and Response are normal replies; every other PDU type goes
            ' to the failure path, whatever the response code.
            Select Case pduType
                Case PduType.UnconfirmedRequest, PduType.Response
                    Dim objectBytes As Byte()
                    If responseCode = FieldBusResponseCode.OK Then
                        ' The payload is everything after the 20-byte header; a 30-byte response
                        ' gives a 10-byte object.
                        objectBytes = New Byte(data.Length - 20 - 1) {}
                        Array.Copy(data, 20, objectBytes, 0, objectBytes.Length)
                        DecodeSuccessfulResponse(objectBytes)
                    Else
                        ' A normal PDU with a non-OK code throws without decoding the payload, so
                        ' no response object is set.
                        Throw New FieldBusTransactionException(String.Format("The transaction has returned the following error: {0}", responseCode.ToString()), responseCode)
                    End If
                Case Else
                    ' The payload is decoded into the error type first, so the exception thrown
                    ' next can carry it as ResponseObject. The method therefore returns True only
                    ' on success.
                    Dim objectBytes As Byte() = New Byte(data.Length - 20 - 1) {}
                    Array.Copy(data, 20, objectBytes, 0, objectBytes.Length)
                    DecodeFieldBusFailureResponse(objectBytes)
                    Throw New FieldBusTransactionException("An error occured while executing the transaction. The error was: " & responseCode.ToString() & ".", responseCode, Nothing, Me.ResponseObject)
            End Select

            Return True
        End Function

        Private Sub DecodeFieldBusFailureResponse(ByVal objectBytes As Byte())
            ' The error type comes from an attribute on the request type, not the response, so
            ' each request class picks its own fault object.
            Dim faultObjectTypes As Object() = RequestObject.GetType().GetCustomAttributes(GetType(FieldBusErrorObjectTypeAttribute), True)
            If faultObjectTypes.Length = 0 Then
                Throw New InvalidOperationException("The RequestObject must define the FieldBusErrorObjectType attribute to specify the type of object to use for failure requests.")
            End If
            SetResponseObject(DecodeObject(DirectCast(faultObjectTypes(0), FieldBusErrorObjectTypeAttribute).ObjectType, objectBytes))
        End Sub

        Protected Overrides Function EncodeObject(ByVal objectToEncode As Object) As Byte()
            Return _BcpEncoder.EncodeObject(objectToEncode)
        End Function

        Protected Overrides Function DecodeObject(ByVal objectType As System.Type, ByVal data() As Byte) As Object
            Return _BcpDecoder.DecodeObject(objectType, data)
        End Function

    End Class

End Namespace
