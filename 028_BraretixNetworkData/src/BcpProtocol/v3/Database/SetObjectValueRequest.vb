' Writes a string value to an object given by handle and path. No SuccessObjectType is declared
' here.
Namespace BcpProtocol.v3.Database

<DatabaseService(DatabaseServiceType.SetObjectValue)> _
Public Class SetObjectValueRequest
	Inherits DatabaseRequest

    <BcpMember(0)> Public ObjectHandle As String
    <BcpMember(1)> Public ObjectPath As String
	<BcpMember(2)> Public Value As String

End Class

End Namespace
