' Requests an object's value as a string, addressed by a handle and a path sent as members 0 and
' 1. The reply holds the response code and the value.
Namespace BcpProtocol.v3.Database

<DatabaseService(DatabaseServiceType.GetObjectValue)> _
<SuccessObjectType(GetType(GetObjectValueSuccessResponse))> _
Public Class GetObjectValueRequest
	Inherits DatabaseRequest

    <BcpMember(0)> Public ObjectHandle As String
    <BcpMember(1)> Public ObjectPath As String

End Class

Public Class GetObjectValueSuccessResponse

    <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
	<BcpMember(1)> Public Value As String
End Class


End Namespace
