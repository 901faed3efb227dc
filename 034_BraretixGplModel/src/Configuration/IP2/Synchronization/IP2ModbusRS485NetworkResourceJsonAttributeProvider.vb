' Supplies the JSON serialization attributes for Modbus RS-485 network resources. CanProvide
' selects the resource type, and GetPropertiesAttributes adds hiding and renaming attributes for
' that type after the base provider's own attributes.
Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    Public Class IP2ModbusRS485NetworkResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

        ''' <inheritdoc/>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            ' IsAssignableFrom also matches derived types, so subclasses of this resource get the
            ' same JSON shape.
            Return GetType(IP2ModbusRS485NetworkResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' PortName and DataMode are hidden, so the JSON carries the network only through "port"
        ''' and the serial settings. ObjectName goes out as "key".
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The base attributes are added before the resource-specific ones below.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)
            ' TryCast gives Nothing for any other container type, which then keeps only the base
            ' attributes.
            Dim resource = TryCast(container, IP2ModbusRS485NetworkResource)
            If Not resource Is Nothing Then
                propertyAttributes.AddAttribute(resource.PortName, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.DataMode, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("key"))
                ' The port and serial settings get fixed lowercase names, with hyphens between
                ' words, so DataBits is written as "data-bits".
                propertyAttributes.AddAttribute(resource.Port, New JsonPropertyNameAttribute("port"))
                propertyAttributes.AddAttribute(resource.Speed, New JsonPropertyNameAttribute("speed"))
                propertyAttributes.AddAttribute(resource.Parity, New JsonPropertyNameAttribute("parity"))
                propertyAttributes.AddAttribute(resource.DataBits, New JsonPropertyNameAttribute("data-bits"))
                propertyAttributes.AddAttribute(resource.StopBits, New JsonPropertyNameAttribute("stop-bits"))
            End If
        End Sub

    End Class

End Namespace
