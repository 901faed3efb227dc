Imports Braretix.Network.Data

Namespace Services
Public Interface IDatabaseBacnetService

    Inherits Braretix.Network.Data.Services.IService

    ''' <summary>
    ''' This is settable at run time, so the source of ReadObjectProperty results can change between
    ''' two calls on the same instance.
    ''' </summary>
    Property ReadPropertyFromDatabaseFallbackEnabled As Boolean

    ''' <summary>
    ''' Reads the property from the communication module. If its fallback property is True,
    ''' tries to read from database if device is not responding or 
    ''' object/property does not exist in the comm. module.
    ''' </summary>
    ''' <param name="objectIdentifier"></param>
    ''' <param name="prop"></param>
    ''' <returns></returns>
    Function ReadObjectProperty(objectIdentifier As ObjectIdentifier,
                                prop As PropertyIdentifier,
                                valueType As Type,
                                propertyArrayIndex As Int32) As Object

End Interface
End Namespace
