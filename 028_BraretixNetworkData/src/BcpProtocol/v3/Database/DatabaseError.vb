Namespace BcpProtocol.v3.Database

'The error object type must be defined only once 
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
Public NotInheritable Class DatabaseErrorObjectTypeAttribute
    Inherits Attribute

    Private m_ObjectType As Type
    Public ReadOnly Property ObjectType() As Type
        Get
            Return Me.m_ObjectType
        End Get
    End Property

    ''' <summary>
    ''' Names the type a failed database reply is read into. With AllowMultiple set to False, a
    ''' class carries at most one of these.
    ''' </summary>
    Public Sub New(ByVal objectType As Type)
        MyBase.New()
        Me.m_ObjectType = objectType
    End Sub

End Class

''' <summary>
''' Ties a request class to its database service code, with at most one per class.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
Public NotInheritable Class DatabaseServiceAttribute
    Inherits Attribute

    Private m_DatabaseService As DatabaseServiceType
    Public ReadOnly Property DatabaseService() As DatabaseServiceType
        Get
            Return Me.m_DatabaseService
        End Get
    End Property

    Public Sub New(ByVal databaseService As DatabaseServiceType)
        MyBase.New()
        Me.m_DatabaseService = databaseService
    End Sub
End Class

''' <summary>
''' With BcpMember(0), the response code is the first field of every error payload read this way.
''' </summary>
Public Class DatabaseErrorResponse
'Default error object type which contains only the response code
'Other error objects may exist

    <BcpMember(0)> _
    Public ResponseCode As DatabaseResponseCode
End Class

End Namespace
