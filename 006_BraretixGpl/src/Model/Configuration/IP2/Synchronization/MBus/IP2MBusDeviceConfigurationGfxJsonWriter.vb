' Serializes an IP2 M-Bus device resource into its configuration JSON. The Gfx writer packages a
' single "Write" request and registers IP2MBusDeviceResourceJsonWriter for the resource's runtime
' type while that request is created. That inner writer takes property names and visibility from
' IP2MBusDeviceResourceJsonAttributeProvider, which is linked through its ObjectAttributeProvider
' attribute. It writes the secondary address only in Full addressing mode and writes the
' addressing mode as text.
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.MBus
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Gpl.Model.Configuration.IP.MBus

Namespace Model.Configuration.IP2.Synchronization.MBus
''' <summary>
''' Extended configuration writer (Gfx).
''' </summary>
Public Class IP2MBusDeviceResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    ''' <summary>
    ''' Gets or sets the resource to write.
    ''' This property defines the root object to write with the writer.
    '''</summary>
    Public Shadows Property ObjectToWrite() As IP2.MBus.IP2MBusDeviceResource
        Get
            ' DirectCast throws if the base object is of another type; CanWrite limits this writer
            ' to IP2MBusDeviceResource and its subclasses.
            Return DirectCast(MyBase.ObjectToWrite(), IP2.MBus.IP2MBusDeviceResource)
        End Get
        Set(ByVal value As IP2.MBus.IP2MBusDeviceResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IP2.MBus.IP2MBusDeviceResource).IsAssignableFrom(objectType)
    End Function

    ''' <inheritdoc/>
    Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
        ' Each package holds exactly one request, the device write.
        Return New List(Of IP2ConfigurationRequest)({GetMBusDeviceWriteRequest()})
    End Function

    Private Function GetMBusDeviceWriteRequest() As IP2ConfigurationRequest
        Return MyBase.CreateConfigurationWriteRequest("Write", Sub(writerResolver)
                                                                   ' Registration uses the resource's runtime type, so
                                                                   ' a subclass instance is also written by
                                                                   ' IP2MBusDeviceResourceJsonWriter.
                                                                   writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2MBusDeviceResourceJsonWriter))
                                                               End Sub)
    End Function
End Class

''' <summary>
''' Extended configuration writer.
''' </summary>
<ObjectAttributeProvider(GetType(IP2MBusDeviceResourceJsonAttributeProvider))>
Public Class IP2MBusDeviceResourceJsonWriter
    Inherits IPResourceJsonWriter

    ''' <summary>
    ''' Gets or sets the resource to write.
    ''' This property defines the root object to write with the writer.
    '''</summary>
    Public Shadows Property ObjectToWrite() As IP2.MBus.IP2MBusDeviceResource
        Get
            Return DirectCast(MyBase.ObjectToWrite(), IP2.MBus.IP2MBusDeviceResource)
        End Get
        Set(ByVal value As IP2.MBus.IP2MBusDeviceResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IP2.MBus.IP2MBusDeviceResource).IsAssignableFrom(objectType)
    End Function

    ''' <inheritdoc/>
    Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
        ' The base filter runs first, so a property it excludes is never written, whatever the
        ' addressing mode.
        If (Not MyBase.ShouldWriteProperty(prop)) Then
            Return False
        End If

        If (prop Is Me.ObjectToWrite.SecondaryAddress) Then
            ' The secondary address is emitted only when addressing mode is Full; in
            ' PrimaryAddress mode it is left out of the JSON.
            Return (Me.ObjectToWrite.AddressingMode.Value() = MBusDeviceAddressingMode.Full)
        Else
            Return True
        End If
    End Function

    ''' <inheritdoc/>
    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
        ' The addressing mode skips the base writer so that it is emitted as a text value rather
        ' than as its enum value.
        If (prop Is Me.ObjectToWrite.AddressingMode) Then
            Me.WriteAddressingModeToJObject(node)
        Else
            MyBase.WritePropertyToJObject(prop, node)
        End If
    End Sub

    Private Sub WriteAddressingModeToJObject(node As JContainer)
        Dim addressingModeValueStr = String.Empty
        ' The name comes from the attribute resolver, so it is the "addressing-mode" name assigned
        ' by the attribute provider.
        Dim addressingModeName = Me.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.AddressingMode)

        ' PrimaryAddress becomes "Primary" and Full becomes "Secondary"; any other value writes an
        ' empty string.
        Select Case Me.ObjectToWrite.AddressingMode.Value()
            Case MBusDeviceAddressingMode.PrimaryAddress
                addressingModeValueStr = "Primary"

            Case MBusDeviceAddressingMode.Full
                addressingModeValueStr = "Secondary"
        End Select

        JsonTools.WriteElementValueFromPath(node, addressingModeName, addressingModeValueStr)
    End Sub
End Class

Public Class IP2MBusDeviceResourceJsonAttributeProvider
    Inherits IPResourceJsonAttributeProvider

    ''' <inheritdoc/>
    Public Overrides Function CanProvide(objectType As Type) As Boolean
        Return GetType(IP2.MBus.IP2MBusDeviceResource).IsAssignableFrom(objectType)
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        Dim deviceResource = TryCast(container, IP2.MBus.IP2MBusDeviceResource)
        If (deviceResource IsNot Nothing) Then
            ' Description, manufacturer id and its string form are hidden from the JSON output.
            propertyAttributes.AddAttribute(deviceResource.ObjectDescription, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(deviceResource.ManufacturerId, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(deviceResource.ManufacturerIdAsString, New JsonVisibleAttribute(False))

            ' ObjectName is written as "key", and the remaining properties get the hyphenated
            ' names below.
            propertyAttributes.AddAttribute(deviceResource.ObjectName, New JsonPropertyNameAttribute("key"))
            propertyAttributes.AddAttribute(deviceResource.Speed, New JsonPropertyNameAttribute("baudrate"))
            propertyAttributes.AddAttribute(deviceResource.AddressingMode, New JsonPropertyNameAttribute("addressing-mode"))
            propertyAttributes.AddAttribute(deviceResource.PrimaryAddress, New JsonPropertyNameAttribute("primary-address"))
            propertyAttributes.AddAttribute(deviceResource.SecondaryAddress, New JsonPropertyNameAttribute("secondary-address"))
            propertyAttributes.AddAttribute(deviceResource.PollingPeriod, New JsonPropertyNameAttribute("polling-period"))
            propertyAttributes.AddAttribute(deviceResource.Points, New JsonPropertyNameAttribute("points"))
            ' Points are written as a map keyed per element rather than as an array; the resource
            ' implements ICollectionElementKeyProvider and keys each point by its name.
            propertyAttributes.AddAttribute(deviceResource.Points, New JsonCollectionRepresentationAttribute(JsonCollectionRepresentation.AsKeyMap))
        End If
    End Sub
End Class
End Namespace
