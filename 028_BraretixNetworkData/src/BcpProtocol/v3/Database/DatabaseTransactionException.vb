' Exceptions for failed database transactions, keeping the server's response code and, optionally,
' a custom error reply. The code survives binary serialization because GetObjectData and the
' serialization constructor use the same key. ResourceUsedException is a subtype whose message
' constructors set the code to ResourceBusy.
Namespace BcpProtocol.v3.Database

<Serializable()> Public Class DatabaseTransactionException
    Inherits BcpTransactionException


#Region "Declarations - Locals"

    Private m_ErrorCode As DatabaseResponseCode
    ''' <summary>
    ''' Set only by the four-argument constructor; every other constructor leaves it Nothing.
    ''' </summary>
    Private m_CustomError As DatabaseErrorResponse

#End Region

#Region "Declarations - Properties"

    ''' <summary>
    ''' Holds the enum's zero value when built with the parameterless constructor.
    ''' </summary>
    Public ReadOnly Property ErrorCode() As DatabaseResponseCode
        Get
            Return Me.m_ErrorCode
        End Get
    End Property

    Public ReadOnly Property CustomError() As DatabaseErrorResponse
        Get
            Return Me.m_CustomError
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ' Reads the code back under the same key that GetObjectData writes, so renaming one key
        ' without the other breaks deserialization.
        Me.m_ErrorCode = CType(info.GetValue("DatabaseTransactionException.ErrorCode", GetType(DatabaseResponseCode)), DatabaseResponseCode)
    End Sub

    Public Sub New(ByVal message As String, ByVal errorCode As DatabaseResponseCode)
        MyBase.New(message)
        Me.m_ErrorCode = errorCode
    End Sub

    Public Sub New(ByVal message As String, ByVal errorCode As DatabaseResponseCode, ByVal innerException As Exception)
        MyBase.New(message, innerException)
        Me.m_ErrorCode = errorCode
    End Sub

    Public Sub New(ByVal message As String, ByVal errorCode As DatabaseResponseCode, ByVal innerException As Exception, ByVal customError As DatabaseErrorResponse)
        MyBase.New(message, innerException)
        Me.m_ErrorCode = errorCode
        Me.m_CustomError = customError
    End Sub

    ''' <summary>
    ''' Adds the error code after the base data so the serialization constructor above can restore
    ''' it.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("DatabaseTransactionException.ErrorCode", Me.m_ErrorCode, GetType(DatabaseResponseCode))
    End Sub

End Class

''' <summary>
''' Both message constructors set the code to ResourceBusy, so a catch filtered on that code also
''' matches this type.
''' </summary>
<Serializable()> Public Class ResourceUsedException
    Inherits DatabaseTransactionException

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message, DatabaseResponseCode.ResourceBusy)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, DatabaseResponseCode.ResourceBusy, innerException)
    End Sub

End Class

End Namespace
