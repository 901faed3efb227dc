Imports System.Xml
Imports Braretix.Gpl.Network.Data.NLight
Imports Braretix.Network.Data.Rest.Services

Namespace Model.Configuration.IP.NLight

    ''' <summary>
    ''' Shared operations on the nLight resources: their BACnet objects (features), the channel
    ''' values the device reports and the device XML they are read from.
    ''' </summary>
    Public Class NLightResourceHelper

        ''' <summary>
        ''' The channel type value of the device holds the mode in its 16 bit (global) and the type
        ''' in its low bits, as the channel identifiers are built (type, 16 Or type).
        ''' </summary>
        Private Const ChannelModeMask As Integer = &H10
        Private Const ChannelTypeMask As Integer = &HF

        ''' <summary>
        ''' Device type text the device gives a channel on a specific bridge.
        ''' </summary>
        Private Const BridgeDeviceType As String = "BRIDGE"

#Region "Channels"

        Public Shared Function GetChannelModeFromChannelTypeDeviceValue(channelTypeDeviceValue As Integer) As NLightChannelMode
            Return CType(channelTypeDeviceValue And ChannelModeMask, NLightChannelMode)
        End Function

        Public Shared Function GetChannelTypeFromChannelTypeDeviceValue(channelTypeDeviceValue As Integer) As NLightChannelType
            Return CType(channelTypeDeviceValue And ChannelTypeMask, NLightChannelType)
        End Function

        ''' <summary>
        ''' The gateway whose wildcard is the device type (ECY, FIRST), SpecificBridge for a bridge,
        ''' Undefined for anything else.
        ''' </summary>
        Public Shared Function GetGatewayTypeFromDeviceTypeString(deviceType As String) As NLightChannelGatewayType
            If String.IsNullOrEmpty(deviceType) Then Return NLightChannelGatewayType.Undefined

            For Each gatewayType As NLightChannelGatewayType In [Enum].GetValues(GetType(NLightChannelGatewayType))
                If NLightChannelGatewayTypeHelper.IsWildcardSupported(gatewayType) AndAlso String.Equals(NLightChannelGatewayTypeHelper.GetWildcard(gatewayType), deviceType, StringComparison.OrdinalIgnoreCase) Then
                    Return gatewayType
                End If
            Next

            If String.Equals(deviceType, BridgeDeviceType, StringComparison.OrdinalIgnoreCase) Then
                Return NLightChannelGatewayType.SpecificBridge
            End If

            Return NLightChannelGatewayType.Undefined
        End Function

        ''' <summary>
        ''' The channel as the device describes it, built from the resource's configuration.
        ''' </summary>
        Public Shared Function GetChannelInfoFromResource(resource As NLightChannelResource) As NLightChannelInfo
            Dim deviceType As String = String.Empty
            Select Case resource.GatewayType.Value
                Case NLightChannelGatewayType.SpecificBridge
                    deviceType = BridgeDeviceType
                Case Else
                    deviceType = NLightChannelGatewayTypeHelper.GetWildcard(resource.GatewayType.Value)
            End Select

            Return New NLightChannelInfo() With {
                .ChannelType = CInt(resource.ChannelMode.Value) Or CInt(resource.ChannelType.Value),
                .DeviceType = deviceType,
                .HexID = resource.GatewayId.Value,
                .ZoneId = CStr(resource.ZoneId.Value),
                .ChannelNumber = resource.ChannelNumber.Value,
                .Label = resource.Label.Value,
                .ResourceNumber = resource.Index + 1,
                .UniqueId = resource.UniqueId.Value
            }
        End Function

        ''' <summary>
        ''' Leaves the channel with one BACnet object per given feature: objects of other features
        ''' are deleted, missing ones created at the identifier the feature gives them.
        ''' </summary>
        Public Shared Function UpdateNLightChannelResourceFeatures(resource As NLightChannelResource, features As List(Of NLightFeature)) As List(Of NLightBacnetObjectResource)
            Dim objects = resource.GetObjects().ToList()

            For Each objectResource In objects
                If Not features.Contains(objectResource.Feature) Then
                    objectResource.Delete()
                End If
            Next

            For Each feature In features
                If Not objects.Exists(Function(o) o.Feature = feature) Then
                    AddObjectResource(resource, feature, Nothing)
                End If
            Next

            Return resource.GetObjects().ToList()
        End Function

        Public Shared Sub DeleteNLightChannelResources(project As Project)
            For Each resource In project.ResourceManager.GetResources(Of NLightChannelResource)(True)
                resource.Delete()
            Next
        End Sub

#End Region

#Region "Devices"

        ''' <summary>
        ''' Adds to the device the BACnet object of a feature, on the given pole for a pole feature,
        ''' unless the device has it already.
        ''' </summary>
        Public Shared Function AddFeatureToDeviceResource(resource As NLightDeviceResource, feature As NLightFeature, poleNumber As Integer?) As NLightBacnetObjectResource
            Dim existing = resource.GetObjects().FirstOrDefault(Function(o) o.Feature = feature AndAlso
                (Not poleNumber.HasValue OrElse (TypeOf o Is INLightPoleFeatureResource AndAlso DirectCast(o, INLightPoleFeatureResource).PoleNumberProperty.Value = poleNumber.Value)))
            If existing IsNot Nothing Then Return existing

            Return AddObjectResource(resource, feature, poleNumber)
        End Function

        ''' <summary>
        ''' The device's model and its features (per pole for the pole features) as a template.
        ''' </summary>
        Public Shared Function GetTemplateInfoFromResource(resource As NLightDeviceResource) As NLightDeviceTemplateInfo
            Dim templateInfo As New NLightDeviceTemplateInfo(resource.Model.Value)

            For Each objectResource In resource.GetObjects()
                Dim featureInfo As New NLightFeatureInfo(objectResource.Feature)
                If TypeOf objectResource Is INLightPoleFeatureResource Then
                    Dim poleNumber = DirectCast(objectResource, INLightPoleFeatureResource).PoleNumberProperty.Value
                    Dim pole = templateInfo.Poles.Find(Function(p) p.Number = poleNumber)
                    If pole Is Nothing Then
                        pole = New NLightDevicePoleInfo(poleNumber)
                        templateInfo.Poles.Add(pole)
                    End If
                    featureInfo.SetOwner(pole)
                    pole.Features.Add(featureInfo)
                Else
                    featureInfo.SetOwner(templateInfo)
                    templateInfo.Features.Add(featureInfo)
                End If
            Next

            Return templateInfo
        End Function

        Public Shared Sub SaveResourceAsTemplate(resource As NLightDeviceResource, templateFile As NLightDeviceTemplateFile)
            templateFile.Save(GetTemplateInfoFromResource(resource))
        End Sub

        ''' <summary>
        ''' Gives the device the template's model and exactly the template's features.
        ''' </summary>
        Public Shared Sub UpdateNLightDeviceResourceFromTemplate(resource As NLightDeviceResource, templateInfo As NLightDeviceTemplateInfo)
            For Each objectResource In resource.GetObjects().ToList()
                objectResource.Delete()
            Next

            resource.Model.Value = templateInfo.ModelName
            For Each featureInfo In templateInfo.Features
                AddFeatureToDeviceResource(resource, featureInfo.Id, Nothing)
            Next
            For Each pole In templateInfo.Poles
                For Each featureInfo In pole.Features
                    AddFeatureToDeviceResource(resource, featureInfo.Id, pole.Number)
                Next
            Next
            resource.Save()
        End Sub

        ''' <summary>
        ''' Reads the configuration of the chosen nLight device from the device into the resource.
        ''' </summary>
        Public Shared Sub UpdateNLightDeviceResourceFromDeviceInfo(resource As NLightDeviceResource, deviceInfo As NLightDeviceInfo, options As NLightDeviceXmlReadOptions)
            Dim xml = RequestConfigurationXml(resource, String.Format(DeviceConfigurationUri, deviceInfo.Identifier))
            If Not ReadNLightDeviceResourceFromXml(resource, xml, options) Then
                Throw New InvalidConfigurationException($"The device holds no nLight device '{deviceInfo.Identifier}'")
            End If
        End Sub

        ''' <summary>
        ''' Reads the nLight device the device's configuration XML holds into the resource; False
        ''' when it holds none.
        ''' </summary>
        Public Shared Function ReadNLightDeviceResourceFromXml(resource As NLightDeviceResource, xml As String, options As NLightDeviceXmlReadOptions) As Boolean
            Dim node = GetConfigurationNode(xml, "NLightDevice")
            If node Is Nothing Then Return False

            Dim reader As New NLightDeviceResourceXmlReader() With {.ObjectToRead = resource}
            reader.ReadFromXmlNode(node, options)
            Return True
        End Function

        Public Shared Sub DeleteNLightDeviceResources(project As Project)
            For Each resource In project.ResourceManager.GetResources(Of NLightDeviceResource)(True)
                resource.Delete()
            Next
        End Sub

#End Region

#Region "Profiles"

        Public Shared Function CreateNLightProfileResource(resourceManager As ResourceManager) As NLightProfileResource
            Dim resource = DirectCast(resourceManager.CreateNextResource(GetType(NLightProfileResource), Nothing, String.Empty, True), NLightProfileResource)
            resourceManager.AddResourceInfo(resource)
            Return resource
        End Function

        ''' <summary>
        ''' Reads the configuration of the chosen profile from the device into the resource.
        ''' </summary>
        Public Shared Sub UpdateNLightProfileResourceFromProfileInfo(resource As NLightProfileResource, profileInfo As NLightProfileInfo)
            Dim xml = RequestConfigurationXml(resource, String.Format(ProfileConfigurationUri, profileInfo.Identifier))
            If Not ReadNLightProfileResourceFromXml(resource, xml) Then
                Throw New InvalidConfigurationException($"The device holds no nLight profile '{profileInfo.Name}'")
            End If
        End Sub

        Public Shared Function ReadNLightProfileResourceFromXml(resource As NLightProfileResource, xml As String) As Boolean
            Dim node = GetConfigurationNode(xml, "NLightProfile")
            If node Is Nothing Then Return False

            Dim reader As New NLightProfileResourceXmlReader() With {.ObjectToRead = resource}
            reader.ReadFromXmlNode(node)
            Return True
        End Function

        Public Shared Sub DeleteNLightProfileResources(project As Project)
            For Each resource In project.ResourceManager.GetResources(Of NLightProfileResource)(True)
                resource.Delete()
            Next
        End Sub

#End Region

#Region "Objects"

        ''' <summary>
        ''' Creates the owner's BACnet object resource of a feature (on a pole if given) and relates
        ''' it to the owner.
        ''' </summary>
        Private Shared Function AddObjectResource(owner As ConfigurableResource, feature As NLightFeature, poleNumber As Integer?) As NLightBacnetObjectResource
            Dim resourceType = NLightFeatureHelper.GetFeatureResourceType(feature)
            Dim index = NLightObjectIdentifierHelper.ComposeObjectIdentifier(owner.Index + 1, feature, poleNumber) - 1

            Dim objectResource = DirectCast(owner.ResourceManager.GetResourceInfo(resourceType, index, True), NLightBacnetObjectResource)
            If objectResource Is Nothing Then
                objectResource = DirectCast(owner.ResourceManager.CreateInactiveResource(resourceType, index), NLightBacnetObjectResource)
            End If
            If poleNumber.HasValue AndAlso TypeOf objectResource Is INLightPoleFeatureResource Then
                DirectCast(objectResource, INLightPoleFeatureResource).PoleNumberProperty.Value = poleNumber.Value
            End If
            owner.ResourceManager.AddRelation(owner, objectResource, ResourceRelationshipType.Network)
            objectResource.Save()

            Return objectResource
        End Function

#End Region

#Region "Identifiers"

        ''' <summary>
        ''' The device files keeping which device or channel each global identifier of the project
        ''' stands for.
        ''' </summary>
        Private Const DeviceGlobalMappingFileName As String = "nLight/deviceMappings.xml"
        Private Const ChannelGlobalMappingFileName As String = "nLight/channelMappings.xml"

        Private Shared Function GetDevice(resource As ConfigurableResource) As Braretix.Network.Data.IDevice
            Return resource.ResourceManager.Project.DevicePlatform.Device
        End Function

        ''' <summary>
        ''' Writes to the device the identifier of the nLight device each device resource number
        ''' (its addressing) stands for, for every device resource of the project.
        ''' </summary>
        Public Shared Sub ApplyNLightDevicesGlobalMapping(resources As List(Of NLightDeviceResource))
            If resources.Count = 0 Then Return

            Dim mappings As New NLightDeviceGlobalMappingInfoCollection()
            For Each resource In resources(0).ResourceManager.GetResources(Of NLightDeviceResource)(True)
                If Not String.IsNullOrEmpty(resource.UniqueIdentifier.Value) Then
                    mappings.Add(New NLightDeviceGlobalMappingInfo() With {.GlobalIdentifier = CStr(resource.Index + 1), .DeviceIdentifier = resource.UniqueIdentifier.Value})
                End If
            Next
            mappings.WriteToDevice(GetDevice(resources(0)), DeviceGlobalMappingFileName)
        End Sub

        ''' <summary>
        ''' Writes to the device the channel each global channel identifier of the project stands for.
        ''' </summary>
        Public Shared Sub ApplyNLightChannelsGlobalMapping(resources As List(Of NLightChannelResource))
            If resources.Count = 0 Then Return

            Dim mappings As New NLightChannelGlobalMappingInfoCollection()
            For Each resource In resources(0).ResourceManager.GetResources(Of NLightChannelResource)(True)
                mappings.Add(New NLightChannelGlobalMappingInfo() With {.GlobalIdentifier = resource.GlobalUniqueIdentifier.Value, .DeviceIdentifier = resource.GetUniqueId(False)})
            Next
            mappings.WriteToDevice(GetDevice(resources(0)), ChannelGlobalMappingFileName)
        End Sub

        ''' <summary>
        ''' Takes each channel's global identifier from the device's mapping of its channel, and
        ''' generates one for a channel that has none.
        ''' </summary>
        Public Shared Sub UpdateGlobalChannelsIdentifiers(resources As List(Of NLightChannelResource))
            If resources.Count = 0 Then Return

            Dim mappings As New NLightChannelGlobalMappingInfoCollection()
            mappings.ReadFromDevice(GetDevice(resources(0)), ChannelGlobalMappingFileName)
            For Each resource In resources
                Dim deviceIdentifier = resource.GetUniqueId(False)
                Dim mapping = mappings.FirstOrDefault(Function(m) String.Equals(m.DeviceIdentifier, deviceIdentifier, StringComparison.OrdinalIgnoreCase))
                If mapping IsNot Nothing Then
                    resource.GlobalUniqueIdentifier.FastSetValue(mapping.GlobalIdentifier)
                ElseIf String.IsNullOrEmpty(resource.GlobalUniqueIdentifier.Value) Then
                    resource.GlobalUniqueIdentifier.FastSetValue(Guid.NewGuid().ToString("N").ToUpper())
                End If
            Next
        End Sub

        ''' <summary>
        ''' Sets each profile's identifier (not kept in the project) to the identifier of the
        ''' device's profile of the same name, empty when the device has none.
        ''' </summary>
        Public Shared Sub UpdateProfileIdentifiers(resources As List(Of NLightProfileResource))
            If resources.Count = 0 Then Return

            Dim profiles As New NLightProfileInfoCollection()
            profiles.ReadFromDevice(GetDevice(resources(0)))
            For Each resource In resources
                Dim profile = profiles.FirstOrDefault(Function(p) String.Equals(p.Name, resource.ProfileName.Value, StringComparison.OrdinalIgnoreCase))
                resource.UniqueIdentifier.FastSetValue(If(profile IsNot Nothing, profile.Identifier, String.Empty))
            Next
        End Sub

#End Region

#Region "Xml"

        ''' <summary>
        ''' The device's REST requests for the configuration of one nLight device, profile or
        ''' channel (by its identifier).
        ''' </summary>
        Public Const DeviceConfigurationUri As String = "protocols/nlight/devices/{0}?&encode=xml&$expand=*($levels=1)"
        Public Const ProfileConfigurationUri As String = "protocols/nlight/profiles/{0}?&encode=xml&$expand=*($levels=1)"
        Public Const ChannelConfigurationUri As String = "protocols/nlight/channels/{0}?&encode=xml&$expand=*($levels=1)"

        Private Shared Function RequestConfigurationXml(resource As ConfigurableResource, uri As String) As String
            Return GetDevice(resource).GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))(uri, 1UI).Content
        End Function

        Private Shared Function GetConfigurationNode(xml As String, elementName As String) As XmlNode
            Dim doc As New XmlDocument()
            doc.LoadXml(xml)
            Return doc.SelectSingleNode("//" & elementName)
        End Function

        Public Shared Function ReadNLightChannelResourceFromXml(resource As NLightChannelResource, xml As String, options As NLightChannelXmlReadOptions) As Boolean
            Dim node = GetConfigurationNode(xml, "NLightChannel")
            If node Is Nothing Then Return False

            Dim reader As New NLightChannelResourceXmlReader() With {.ObjectToRead = resource}
            reader.ReadFromXmlNode(node, options)
            Return True
        End Function

        ''' <summary>
        ''' The device gives an object's definition as the direct children of its node, where the
        ''' resource readers read them under Configuration: moves them there.
        ''' </summary>
        Public Shared Sub MoveNLightDefinitionUnderConfigationNode(node As XmlNode)
            Dim configurationNode = node.SelectSingleNode("Configuration")
            If configurationNode Is Nothing Then
                configurationNode = node.OwnerDocument.CreateElement("Configuration")
                node.AppendChild(configurationNode)
            End If

            For Each child In node.ChildNodes.OfType(Of XmlElement)().ToList()
                If child IsNot configurationNode Then
                    configurationNode.AppendChild(child)
                End If
            Next
        End Sub

#End Region

    End Class

End Namespace
