Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
    ''' <summary>
    ''' Parameters of a BACnet remote device discovery started on an IP2 controller, written as JSON.
    ''' </summary>
    <ObjectJsonWriter(GetType(IP2RemoteDeviceDiscoveryRequestParametersBacnetJsonWriter))>
    Public Class IP2BacnetRemoteDeviceDiscoveryRequestParameters
        Inherits BacnetIPRemoteDeviceDiscoveryRequestParameters

    End Class

    ''' <summary>
    ''' Parameters of the discovery of a remote device's objects on an IP2 controller, written as JSON.
    ''' </summary>
    <ObjectJsonWriter(GetType(IP2RemoteDeviceObjectsDiscoveryRequestParametersBacnetJsonWriter))>
    Public Class IP2BacnetRemoteDeviceObjectsDiscoveryRequestParameters
        Inherits BacnetIPRemoteDeviceObjectsDiscoveryRequestParameters

    End Class

    ''' <summary>
    ''' Reply of an IP2 controller to a discovery start, read from JSON.
    ''' </summary>
    <ObjectJsonReader(GetType(IP2RemoteDeviceDiscoveryResponseBacnetJsonReader))>
    Public Class IP2BacnetRemoteDeviceDiscoveryResponse
        Inherits BacnetIPRemoteDeviceDiscoveryResponse

    End Class

    ''' <summary>
    ''' A remote BACnet device known to an IP2 controller, read from JSON; it adds the state of its
    ''' objects' discovery.
    ''' </summary>
    <ObjectJsonReader(GetType(IP2RemoteDeviceInfoBacnetJsonReader))>
    Public Class IP2BacnetRemoteDeviceInfo
        Inherits BacnetIPRemoteDeviceInfo

        ''' <summary>
        '''   Gets the state of the discovery of the device's objects.
        ''' </summary>
        <Browsable(False), ReadOnlyProperty(True)>
        Public ReadOnly Property DiscoveryStatus As GenericProperty(Of IP2RemoteDiscoveryStatus)
            Get
                Return CType(Properties("DiscoveryStatus"), GenericProperty(Of IP2RemoteDiscoveryStatus))
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            AddProperty(New GenericProperty(Of IP2RemoteDiscoveryStatus)(Me, "DiscoveryStatus"))
        End Sub

    End Class

    ''' <summary>
    ''' An object of a remote BACnet device known to an IP2 controller, read from JSON.
    ''' </summary>
    <ObjectJsonReader(GetType(ComponentJsonReader))>
    Public Class IP2BacnetRemoteDeviceObjectInfo
        Inherits BacnetIPRemoteDeviceObjectInfo

    End Class

    ''' <summary>
    ''' Attribute provider for remote device information Json objects: the keys of the IP2
    ''' controller's device entries. Address and Model are worked out locally and not read.
    ''' </summary>
    Public Class IP2RemoteDeviceInfoJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        ''' <inheritdoc />
        Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
            Return GetType(IP2BacnetRemoteDeviceInfo).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc />
        Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim info As IP2BacnetRemoteDeviceInfo = TryCast(container, IP2BacnetRemoteDeviceInfo)

            If info IsNot Nothing Then
                propertyAttributes.AddAttribute(CType(info.Name, ObjectProperty), New JsonPropertyNameAttribute("name"))
                propertyAttributes.AddAttribute(CType(info.Description, ObjectProperty), New JsonPropertyNameAttribute("description"))
                propertyAttributes.AddAttribute(CType(info.Location, ObjectProperty), New JsonPropertyNameAttribute("location"))
                propertyAttributes.AddAttribute(CType(info.InstanceNumber, ObjectProperty), New JsonPropertyNameAttribute("object-instance"))
                propertyAttributes.AddAttribute(CType(info.ModelType, ObjectProperty), New JsonPropertyNameAttribute("model-type"))
                propertyAttributes.AddAttribute(CType(info.ModelName, ObjectProperty), New JsonPropertyNameAttribute("model-name"))
                ' NetworkNumber, IpAddress, IpPort and MacAddress are read inside the "address" node.
                propertyAttributes.AddAttribute(CType(info.NetworkNumber, ObjectProperty), New JsonPropertyNameAttribute("network"))
                propertyAttributes.AddAttribute(CType(info.IpAddress, ObjectProperty), New JsonPropertyNameAttribute("ip"))
                propertyAttributes.AddAttribute(CType(info.IpPort, ObjectProperty), New JsonPropertyNameAttribute("port"))
                propertyAttributes.AddAttribute(CType(info.MacAddress, ObjectProperty), New JsonPropertyNameAttribute("mac-address"))
                propertyAttributes.AddAttribute(CType(info.BacnetObjects, ObjectProperty), New JsonPropertyNameAttribute("objects"))
                propertyAttributes.AddAttribute(CType(info.DiscoveryStatus, ObjectProperty), New JsonPropertyNameAttribute("status"))
                propertyAttributes.AddAttribute(CType(info.Address, ObjectProperty), New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(CType(info.Model, ObjectProperty), New JsonVisibleAttribute(False))
            End If
        End Sub

    End Class
End Namespace
