Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Primitives

Namespace Configuration.Common
    ''' <summary>
    ''' Identifies objects that expose an <see cref="ObjectType"/> and an <see cref="ObjectInstance"/>.
    ''' </summary>
    ''' <remarks>
    ''' This interface might be used for conditionally generating GPL against a specific BACnet 
    ''' object instance.
    ''' </remarks>
    Public Interface IBacnetObjectResource
        ''' <summary>
        ''' Gets the <see cref="ObjectType"/> of the BACnet object.
        ''' </summary>
        ReadOnly Property ObjectType As ObjectType
        ''' <summary>
        ''' Gets the <see cref="ObjectInstance"/> of the BACnet object.
        ''' </summary>
        ReadOnly Property ObjectInstance As Integer
        ''' <summary>
        ''' Get the <see cref="ObjectIdentifier">object identifier</see> for the BACnet object
        ''' fully encapsulating the <see cref="ObjectType"/> and <see cref="ObjectInstance"/>.
        ''' </summary>
        ''' <returns>The object identifier for the BACnet object.</returns>
        Function GetObjectIdentifier() As ObjectIdentifier
        ''' <summary>
        ''' Gets the information about presence of the priority table for specific bacnet object. Used in dc_gennetwork.vm and dc_hwtouch.vm to set dimensionsCoordinatesY.
        ''' </summary>
        ''' <returns>True or false depending whether  given bacnet object has the priority table.</returns>
        Function HasPriorityTable() As Boolean
    End Interface
End Namespace
