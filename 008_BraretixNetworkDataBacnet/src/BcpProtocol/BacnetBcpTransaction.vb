' Turns BACnet request objects into framed field-bus messages, and turns the replies into result
' objects or exceptions. BacnetBcpCommunicationManager creates each transaction with its request
' object, and the overrides here fill the base transaction's encode and decode hooks. An outgoing
' frame starts with four big-endian 32-bit words: the PDU type sits at offset 8 and the service
' number at offset 12, both taken from the request class's PduType and FieldBusService attributes.
' Replies are read with the same offsets. Object bodies go through one encoder and one decoder
' that all transactions share.
#Region " Imports "

Imports System.Net.Sockets
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus
Imports Braretix.Network.Data.Bacnet.BcpProtocol.Encoding
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus

Imports Braretix.Shared.Tools

#End Region

Namespace BcpProtocol

  Public Class BacnetBcpTransaction
    Inherits BcpTransaction

#Region " Attributes "

    ''' <summary>
    ''' Created once and shared by every transaction through the two read-only properties below.
    ''' </summary>
    Private Shared _BcpEncoder As New BacnetBcpEncoder()
    Private Shared _BcpDecoder As New BacnetBcpDecoder()

#End Region

#Region " Properties "

    Public Shared ReadOnly Property BcpEncoderInstance() As BacnetBcpEncoder
      Get
        Return _BcpEncoder
      End Get
    End Property

    Public Shared ReadOnly Property BcpDecoderInstance() As BacnetBcpDecoder
      Get
        Return _BcpDecoder
      End Get
    End Property

#End Region

#Region " Constructor "

    Public Sub New(ByVal communicationManager As BacnetBcpCommunicationManager, ByVal stream As NetworkStream)
      MyBase.New(communicationManager, stream)
    End Sub

    Public Sub New(ByVal communicationManager As BacnetBcpCommunicationManager, ByVal stream As NetworkStream, ByVal requestObject As Object)
      MyBase.New(communicationManager, stream, requestObject)
    End Sub

#End Region

#Region " Methods "

#Region " Protected "

    ''' <summary>
    ''' Both attributes are required and are looked up with inheritance enabled, and if either is
    ''' missing the method throws before anything is encoded. AllowMultiple is False on both, so
    ''' element 0 is the only instance.
    ''' </summary>
    Protected Overrides Function EncodeFieldBusRequest() As Byte()

      Dim serviceByte As Integer
      Dim pduTypeByte As PduType

      If Not RequestObject.GetType().IsDefined(GetType(Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.FieldBusServiceAttribute), True) Then
        Throw New InvalidOperationException("The RequestObject must define a FieldBusService attribute.")
      End If
      If Not RequestObject.GetType().IsDefined(GetType(Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.PduTypeAttribute), True) Then
        Throw New InvalidOperationException("The RequestObject must define a PduType attribute.")
      End If

      serviceByte = CType(RequestObject.GetType().GetCustomAttributes(GetType(Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.FieldBusServiceAttribute), True)(0), Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.FieldBusServiceAttribute).FieldBusService
      pduTypeByte = CType(RequestObject.GetType().GetCustomAttributes(GetType(Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.PduTypeAttribute), True)(0), Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.PduTypeAttribute).PduType

      Dim serviceParameterBytes As Byte() = BcpEncoderInstance.EncodeObject(RequestObject)
      ' Sized for the 16-byte header plus the parameters: 10 parameter bytes give bounds 0 To 25,
      ' which is 26 bytes, and the parameters are copied in from offset 16.
      Dim objectBytes As Byte() = New Byte(0 To serviceParameterBytes.Length + 15) {}

      ' Put the service parameters
      BinaryConverter.PutBytes(0, objectBytes, 0, Endianness.BigEndian)
      ' Offsets 0 and 4 are always zero in an outgoing frame.
      BinaryConverter.PutBytes(0, objectBytes, 4, Endianness.BigEndian)
      BinaryConverter.PutBytes(CType(pduTypeByte, Int32), objectBytes, 8, Endianness.BigEndian)
      BinaryConverter.PutBytes(serviceByte, objectBytes, 12, Endianness.BigEndian)
      Array.Copy(serviceParameterBytes, 0, objectBytes, 16, serviceParameterBytes.Length)

      Return objectBytes

    End Function

    ''' <summary>
    ''' Every branch either returns True or throws, so the method never returns False. The
    ''' unconfirmed-request PDU type and both acknowledgement types count as success. Abort and
    ''' reject each raise their own exception, and any other PDU type is handled as a field-bus
    ''' error.
    ''' </summary>
    Protected Overrides Function DecodeFieldBusResponse(ByVal data As Byte()) As Boolean

      Dim responsePduType As PduType = CType(BinaryConverter.ToInt32(data, 8, Endianness.BigEndian), PduType)

      Select Case responsePduType

        Case Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.UnconfirmedRequest, _
             Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.SimpleAck, _
             Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ComplexAck

          ' Decode the success response object
          Dim objectBytes As Byte() = New Byte(0 To data.Length - 17) {}
          ' The body follows the 16-byte header: a 40-byte reply gives 24 bytes, and a 16-byte
          ' reply gives an empty array.
          Array.Copy(data, 16, objectBytes, 0, objectBytes.Length)
          Me.DecodeSuccessfulResponse(objectBytes)

          Return True

        Case Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.Abort

          Dim abortResponse As New Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.AbortResponse()
          Dim abortResponseBytes As Byte() = New Byte(0 To data.Length - 13) {}

          ' Abort and reject bodies start at offset 12, not 16, so the word in the service-number
          ' slot is handed to the decoder too, where AbortResponse declares Reserved as member 0.
          ' A 20-byte reply yields 8 bytes.
          Array.Copy(data, 12, abortResponseBytes, 0, abortResponseBytes.Length)

          BcpDecoderInstance.DecodeObject(abortResponse, abortResponseBytes)

          Throw New BcpTransactionAbortedException("The transaction has been aborted with the following reason: " & abortResponse.AbortReason.ToString())

        Case Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.Reject

          Dim rejectResponse As New Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.RejectResponse()
          Dim rejectResponseBytes As Byte() = New Byte(0 To data.Length - 13) {}

          Array.Copy(data, 12, rejectResponseBytes, 0, rejectResponseBytes.Length)

          BcpDecoderInstance.DecodeObject(rejectResponse, rejectResponseBytes)

          Throw New BcpTransactionRejectedException("The transaction has been rejected with the following reason: " & rejectResponse.RejectReason.ToString())

        Case Else
          ' Decode the failure response object
          Dim objectBytes As Byte() = New Byte(0 To data.Length - 17) {}
          Array.Copy(data, 16, objectBytes, 0, objectBytes.Length)
          ' The cast below requires the request's error type to be FieldBusErrorResponse or a
          ' class derived from it, as ConfirmedPrivateTransferErrorResponse is.
          Me.DecodeFieldBusFailureResponse(objectBytes)

          Dim errorResponse As Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.FieldBusErrorResponse = CType(Me.ResponseObject, Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.FieldBusErrorResponse)

          Throw New Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.FieldBusTransactionException( _
            String.Format("An error occured while executing the transaction. The error was: {0}/{1}.", _
                          errorResponse.ErrorClass.ToString(), _
                          errorResponse.ErrorCode.ToString()), _
            errorResponse.ErrorClass, _
            errorResponse.ErrorCode, _
            Nothing, _
            errorResponse)

      End Select

    End Function

    ''' <summary>
    ''' The error type comes from the request class's FieldBusErrorObjectType attribute, searched
    ''' with inheritance, so it can come from FieldBusRequest. The decoded object becomes the
    ''' response object that DecodeFieldBusResponse reads next.
    ''' </summary>
    Private Sub DecodeFieldBusFailureResponse(ByVal objectBytes As Byte())

      Dim attributes As Object() = RequestObject.GetType().GetCustomAttributes(GetType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.FieldBusErrorObjectTypeAttribute), True)

      If attributes.Length = 0 Then
        Throw New InvalidOperationException("The RequestObject must define the FieldBusErrorObjectType attribute to specify the type of object to use for failure requests.")
      End If

      Me.SetResponseObject(BcpDecoderInstance.DecodeObject(CType(attributes(0), Braretix.Network.Data.BcpProtocol.v3.FieldBus.FieldBusErrorObjectTypeAttribute).ObjectType, objectBytes))

    End Sub

    ''' <summary>
    ''' Routes the base class's object encoding and decoding through the shared BACnet encoder and
    ''' decoder, so ASN-tagged members are handled the same way there.
    ''' </summary>
    Protected Overrides Function EncodeObject(ByVal objectToEncode As Object) As Byte()
      Return BcpEncoderInstance.EncodeObject(objectToEncode)
    End Function

    Protected Overrides Function DecodeObject(ByVal objectType As System.Type, ByVal data() As Byte) As Object
      Return BcpDecoderInstance.DecodeObject(objectType, data)
    End Function

#End Region

#End Region

  End Class

End Namespace
