' Abstract base whose attributes set the field-bus service class, the error object types for
' field-bus and database errors, and FieldBusSuccessResponse as the success type.
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

Namespace Lon.AX.Protocol.v3

    <ServiceClass(BcpServiceClass.FieldBus)> _
    <FieldBusErrorObjectType(GetType(FieldBusErrorResponse))>
    <DatabaseErrorObjectType(GetType(DatabaseErrorResponse))> _
    <SuccessObjectType(GetType(FieldBusSuccessResponse))> _
    Public MustInherit Class FieldBusRequest

        ''' <summary>
        ''' !!! PROTECTED !!!
        ''' </summary>
        ''' <remarks></remarks>
    Protected Sub New()

    End Sub
    End Class
End Namespace
