' Defines an exception for failed field-bus transactions that carries the BACnet error class and
' code reported by the device, and optionally a richer error-response object. The public
' constructors fill these fields directly. GetObjectData and the protected constructor form a pair
' that writes and reads the two enum values under fixed string keys, so both key strings must stay
' identical.
Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' Carries the device's error class and code as typed values, so callers can branch without
  ''' parsing the message.
  ''' </summary>
  <Serializable()> _
  Public Class FieldBusTransactionException
    Inherits Exception

#Region " Attributes "

    Private m_ErrorClass As Braretix.Network.Data.Bacnet.ErrorClass
    Private m_ErrorCode As Braretix.Network.Data.Bacnet.ErrorCode
    ''' <summary>
    ''' Stays Nothing unless the five-argument constructor supplies it, and it is not written during
    ''' serialization.
    ''' </summary>
    Private m_CustomError As Bacnet.BcpProtocol.FieldBus.FieldBusErrorResponse

#End Region

#Region " Properties "

    Public ReadOnly Property ErrorClass() As Braretix.Network.Data.Bacnet.ErrorClass
      Get
        Return Me.m_ErrorClass
      End Get
    End Property

    Public ReadOnly Property ErrorCode() As Braretix.Network.Data.Bacnet.ErrorCode
      Get
        Return Me.m_ErrorCode
      End Get
    End Property

    ''' <summary>
    ''' Set only by the five-argument constructor and Nothing otherwise. It may hold a subclass such
    ''' as ConfirmedPrivateTransferErrorResponse, so cast it to read extra fields.
    ''' </summary>
    Public ReadOnly Property CustomError As Bacnet.BcpProtocol.FieldBus.FieldBusErrorResponse
      Get
        Return Me.m_CustomError
      End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The parameterless constructor leaves ErrorClass and ErrorCode at their default enum values.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' The runtime formatter calls this when deserializing. It reads back exactly what
    ''' GetObjectData stored, and GetValue throws if either key is missing.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' GetValue returns Object, so CType unboxes it back to the enum type it was stored as.
      Me.m_ErrorClass = CType(info.GetValue("FieldBusTransactionException.ErrorClass", GetType(Braretix.Network.Data.Bacnet.ErrorClass)), Braretix.Network.Data.Bacnet.ErrorClass)
      Me.m_ErrorCode = CType(info.GetValue("FieldBusTransactionException.ErrorCode", GetType(Braretix.Network.Data.Bacnet.ErrorCode)), Braretix.Network.Data.Bacnet.ErrorCode)
    End Sub

    ''' <summary>
    ''' This overload and the next differ only in whether an inner exception is forwarded to the
    ''' base class.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal errorClass As Braretix.Network.Data.Bacnet.ErrorClass, ByVal errorCode As Braretix.Network.Data.Bacnet.ErrorCode)
      MyBase.New(message)
      Me.m_ErrorClass = errorClass
      Me.m_ErrorCode = errorCode
    End Sub

    Public Sub New(ByVal message As String, ByVal errorClass As Braretix.Network.Data.Bacnet.ErrorClass, ByVal errorCode As Braretix.Network.Data.Bacnet.ErrorCode, ByVal innerException As Exception)
      MyBase.New(message, innerException)
      Me.m_ErrorClass = errorClass
      Me.m_ErrorCode = errorCode
    End Sub

    ''' <summary>
    ''' This is the only constructor that sets m_CustomError.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal errorClass As Braretix.Network.Data.Bacnet.ErrorClass, ByVal errorCode As Braretix.Network.Data.Bacnet.ErrorCode, ByVal innerException As Exception, ByVal customError As Bacnet.BcpProtocol.FieldBus.FieldBusErrorResponse)
      MyBase.New(message, innerException)
      Me.m_ErrorClass = errorClass
      Me.m_ErrorCode = errorCode
      Me.m_CustomError = customError
    End Sub

#End Region

    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      ' The base call stores Message, InnerException and the other base state before the two enum
      ' values are added.
      MyBase.GetObjectData(info, context)
      ' This key must match the one read in the serialization constructor, or deserialization
      ' fails.
      info.AddValue("FieldBusTransactionException.ErrorClass", Me.m_ErrorClass, GetType(Braretix.Network.Data.Bacnet.ErrorClass))
      info.AddValue("FieldBusTransactionException.ErrorCode", Me.m_ErrorCode, GetType(Braretix.Network.Data.Bacnet.ErrorCode))
    End Sub

  End Class

End Namespace
