' Exception for a failed field-bus transaction. It carries a field-bus response code and,
' optionally, any custom error object, and it writes the code into serialization data.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
<Serializable()> _
Public Class FieldBusTransactionException
    Inherits BcpTransactionException

#Region " Properties "

    Private m_ErrorCode As FieldBusResponseCode
    Public ReadOnly Property ErrorCode() As FieldBusResponseCode
        Get
            Return Me.m_ErrorCode
        End Get
    End Property

    ''' <summary>
    ''' Only the four-argument constructor sets this. GetObjectData does not write it, so it is
    ''' Nothing after deserialization.
    ''' </summary>
    Private m_CustomError As Object
    Public ReadOnly Property CustomError() As Object
        Get
            Return Me.m_CustomError
        End Get
    End Property

#End Region 'Properties

#Region " Constructors "

    ''' <summary>
    ''' Leaves ErrorCode at the enum's default zero value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reads the error code back under the key GetObjectData writes. The two key strings must
    ''' match, or GetValue finds no entry and deserialization fails.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        Me.m_ErrorCode = CType(info.GetValue("FieldBusTransactionException.ErrorCode", GetType(FieldBusResponseCode)), FieldBusResponseCode)
    End Sub

    Public Sub New(ByVal message As String, ByVal errorCode As FieldBusResponseCode)
        MyBase.New(message)
        Me.m_ErrorCode = errorCode
    End Sub

    Public Sub New(ByVal message As String, ByVal errorCode As FieldBusResponseCode, ByVal innerException As Exception)
        MyBase.New(message, innerException)
        Me.m_ErrorCode = errorCode
    End Sub

    Public Sub New(ByVal message As String, ByVal errorCode As FieldBusResponseCode, ByVal innerException As Exception, ByVal customError As Object)
        MyBase.New(message, innerException)
        Me.m_ErrorCode = errorCode
        Me.m_CustomError = customError
    End Sub

#End Region 'Constructors

    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("FieldBusTransactionException.ErrorCode", Me.m_ErrorCode, GetType(FieldBusResponseCode))
    End Sub

End Class
End Namespace
