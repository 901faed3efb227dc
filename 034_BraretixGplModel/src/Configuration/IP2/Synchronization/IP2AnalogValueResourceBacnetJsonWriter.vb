' Writes the BACnet part of an analog value resource's configuration to JSON, reusing the
' object-value writer it inherits and adding only the typed object and the type check. JSON names
' come from the attribute provider named on the class.
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
''' <summary>
''' JSON serialization for <see cref="IP2BacnetAnalogValueResource" />.
''' </summary>
<ObjectAttributeProvider(GetType(IP2AnalogValueResourceJsonAttributeProvider))>
Public Class IP2AnalogValueResourceBacnetJsonWriter
    Inherits IP2ObjectValueResourceBacnetJsonWriter

    Public Shadows Property ObjectToWrite As IP2BacnetAnalogValueResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetAnalogValueResource)
        End Get
        Set(value As IP2BacnetAnalogValueResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    ''' <summary>
    ''' Because IsAssignableFrom is used, subclasses of the analog value resource are accepted too.
    ''' </summary>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return (GetType(IP2BacnetAnalogValueResource).IsAssignableFrom(objectType))
    End Function

End Class
End Namespace
