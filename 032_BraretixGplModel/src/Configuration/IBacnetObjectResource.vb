' Exposes a BACnet object's type, instance and identifier, and the object types it can be
' configured as.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet

Namespace Configuration
Public Interface IBacnetObjectResource

    ReadOnly Property ConfigurableObjectTypes() As ObjectType()
    ReadOnly Property ObjectType() As ObjectType
    ReadOnly Property ObjectInstance() As Integer
    Function GetObjectIdentifier() As ObjectIdentifier

End Interface
End Namespace
