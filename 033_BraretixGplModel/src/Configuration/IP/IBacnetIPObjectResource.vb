' Extends the common BACnet object resource contract with an array of configurable object types.
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP

    Public Interface IBacnetIPObjectResource
        Inherits Configuration.Common.IBacnetObjectResource

        ReadOnly Property ConfigurableObjectTypes As ObjectType()

    End Interface


End Namespace
