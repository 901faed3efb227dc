Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet

Namespace Configuration
Public Interface IBacnetObjectResource

    ReadOnly Property ObjectType() As ObjectType
    ReadOnly Property ObjectInstance() As Integer
    Function GetObjectIdentifier() As ObjectIdentifier

End Interface
End Namespace
