' Reads the BACnet part of an analog value resource's configuration from JSON, building on the
' object-value reader it inherits. Its JSON property names, such as "units", come from the
' attribute provider named on the class. Its number format is not read from JSON: it is derived
' from the object unit the resource already holds.
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
''' <summary>
''' JSON deserialization for <see cref="IP2BacnetAnalogValueResource" />.
''' </summary>
<ObjectAttributeProvider(GetType(IP2AnalogValueResourceJsonAttributeProvider))>
Public Class IP2AnalogValueResourceBacnetJsonReader
    Inherits IP2ObjectValueResourceBacnetJsonReader

    ''' <summary>
    ''' Gives a typed view of the base reader's object. The DirectCast throws if the base holds an
    ''' object that isn't an analog value resource.
    ''' </summary>
    Public Shadows Property ObjectToRead As IP2BacnetAnalogValueResource
        Get
            Return DirectCast(MyBase.ObjectToRead, IP2BacnetAnalogValueResource)
        End Get
        Set(value As IP2BacnetAnalogValueResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return (GetType(IP2BacnetAnalogValueResource).IsAssignableFrom(objectType))
    End Function

    ''' <summary>
    ''' Read format from JSON gfx node
    ''' </summary>
    Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
        ' The JSON node is ignored here. The format is built from the unit value on the resource,
        ' so it reflects whatever unit the resource holds when this runs.
        ReadFormatFromObjectUnit(ObjectToRead.ObjectUnit.Value)
    End Sub

    Protected Overrides Function ShouldReadFormat() As Boolean
        ' This is true when no format is set or the current format is an engineering-units format.
        ' A format of any other type makes it false.
        Return Me.ObjectToRead.ResourceFormat Is Nothing OrElse TypeOf Me.ObjectToRead.ResourceFormat Is Shapes.Blocks.EngineeringUnitsFormat
    End Function
End Class
End Namespace
