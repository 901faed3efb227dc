' Base class for database requests; its attributes name the Database service class and the default
' success and error reply types.
Namespace BcpProtocol.v3.Database

<SuccessObjectType(GetType(DatabaseSuccessResponse))> _
<ServiceClass(BcpServiceClass.Database)> _
<DatabaseErrorObjectType(GetType(DatabaseErrorResponse))> _
Public MustInherit Class DatabaseRequest

End Class

End Namespace
