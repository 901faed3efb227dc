' Lists BACnet network-value remote objects from a device and imports each one as an
' IP2BacnetNetworkValueResource. ListObjects sends the plain device list request and then its
' metadata variant. It copies each object's $control attribute from the metadata into the list
' JSON, and turns persisted objects that carry that attribute into import infos. During import,
' ConfigurationOwnership decides how an existing resource is matched, how a new index is chosen,
' and whether the resource is attached to a remote device resource or detached from one. New
' resources are flagged to force device configuration, and reading also gathers each remote
' property through its own request.
Option Explicit On
Option Strict On

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace Configuration.Import.IP2
  Partial Public Class IP2NetworkValueRemoteObjectImportHandler

    Inherits IP2ResourceImportHandler

    ''' <summary>
    ''' When a device entry is keyed by this value, the key itself becomes the import's device
    ''' instance instead of the device's instance number.
    ''' </summary>
    Private Const DeviceUniversalIdentifier As Integer = &H3FFFFF

    ''' <summary>
    ''' Device entries keyed by this value are skipped when import infos are built.
    ''' </summary>
    Private Const DeviceAnyIdentifier As Integer = &H400000

    ''' <summary>
    ''' Name of the second list call; its response supplies the $control attributes that the plain
    ''' list response does not carry.
    ''' </summary>
    Private Const ListMetadataRequestName As String = "ListBacnetRemoteDevicesMetadata"

    ''' <summary>
    ''' Chooses between device-owned and standalone network values. The constructor sets it to
    ''' Device, and matching, index allocation and preparation all read it, so it should be set
    ''' before objects are imported.
    ''' </summary>
    Private _ConfigurationOwnership As IP2RemoteObjectImportConfigurationOwnership

    Public Overrides ReadOnly Property ImportedObjectType As Type
      Get
        Return GetType(IP2BacnetNetworkValueResource)
      End Get
    End Property

    Public Overrides ReadOnly Property ImportInfoType As Type
      Get
        Return GetType(IP2NetworkValueRemoteObjectImportInfo)
      End Get
    End Property

    Protected Overrides ReadOnly Property ListRequestName As String
      Get
        Return "ListBacnetRemoteDevices"
      End Get
    End Property

    Protected Overrides ReadOnly Property ReadRequestName As String
      Get
        Return "ReadBacnetRemoteObject"
      End Get
    End Property

    Public Property ConfigurationOwnership As IP2RemoteObjectImportConfigurationOwnership
      Get
        Return _ConfigurationOwnership
      End Get
      Set(value As IP2RemoteObjectImportConfigurationOwnership)
        _ConfigurationOwnership = value
      End Set
    End Property

    Public Sub New(project As Project)
      MyBase.New(project)

      ' This ensures that we keep compatibility with the original import behavior of BACnet network value objects.
      ConfigurationOwnership = IP2RemoteObjectImportConfigurationOwnership.Device
    End Sub

    ''' <summary>
    ''' Returns only the objects that pass normalization and filtering; the list is empty when the
    ''' device reports none.
    ''' </summary>
    Public Overrides Function ListObjects() As List(Of IObjectImportInfo)
      Dim response As IRestResponse = ExecuteListRequest()
      Return ReadImportInfoFromListRequestResponse(response)
    End Function

    ''' <summary>
    ''' The two requests are sent one after the other. The $control lookup only finds values when
    ''' the metadata response uses the same device and object keys as the list response.
    ''' </summary>
    Private Function ExecuteListRequest() As IRestResponse
      ' Call the default version of "List BACnet Remote Devices" (without resource index), returning all persisted devices
      ' but without their objects.
      ' (subobjects description are truncated and can't be used to list network value objects).
      Dim listRequest = GetListRequest()
      Dim listResponse As IRestResponse = SendRequestToDevice(listRequest)

      ' Call the metadata version of the list request to reveal the objects.
      Dim listMetadataRequest = GetListMetadataRequest()
      Dim listMetadataResponse As IRestResponse = SendRequestToDevice(listMetadataRequest)

      ' Normalize the list of persisted devices with objects
      Return NormalizeListRequestResponse(listResponse, listMetadataResponse)
    End Function

    Private Function NormalizeListRequestResponse(listResponse As IRestResponse, metadataResponse As IRestResponse) As IRestResponse
      ' Both contents must parse as JSON objects; empty or non-object content makes JObject.Parse
      ' throw, and nothing here catches it.
      Dim listObject = Newtonsoft.Json.Linq.JObject.Parse(listResponse.Content)
      Dim metadataObject = Newtonsoft.Json.Linq.JObject.Parse(metadataResponse.Content)

      'Get all remote objects entries
      Dim objectNodes = listObject.SelectTokens("$..objects.*.*")?.ToList()

      'Process each remote object
      If objectNodes IsNot Nothing Then
        ' The JSONPath matches every entry two levels below any objects node, that is
        ' objects.<type>.<instance>, and the cast assumes each such entry is a JSON object.
        For Each remoteObjectNode In objectNodes
          ' Read/assign Control attribute on the remote object (read from metadata response)
          TryNormalizeObjectControlAttribute(DirectCast(remoteObjectNode, JObject), metadataObject)
        Next
      End If

      'Re-assign normalized response
      listResponse.Content = listObject.ToString()

      'Return normalized response
      Return listResponse
    End Function

    ''' <summary>
    ''' The lookup path is the object's own path in the list document under $metadata, so an object
    ''' at A.objects.B.C is read from $metadata.A.objects.B.C.$control. Returns True only when a
    ''' non-empty string was found and added. Any exception is swallowed and gives False with the
    ''' node unchanged.
    ''' </summary>
    Private Function TryNormalizeObjectControlAttribute(objectNode As JObject, metadataNode As JObject) As Boolean

      Try
        'Read "$control" attribute in metadata and duplicate it on the object node
        Dim controlAttributePath = $"$metadata.{objectNode.Path}.$control"
        Dim controlAttribute As String = CStr(metadataNode.SelectToken(controlAttributePath))
        'Assign to object node
        If Not String.IsNullOrEmpty(controlAttribute) Then
          ' JObject.Add throws if the node already has $control; the catch below turns that into
          ' False.
          objectNode.Add("$control", New JValue(controlAttribute))
          Return True
        End If

      Catch ex As System.Exception
        'Ignore reading exception
      End Try

      Return False
    End Function

    ''' <summary>
    ''' Looks up the metadata request for the imported type but formats it with the plain list
    ''' request's parameters, so both calls address the same scope. It throws when the platform
    ''' defines no such request for the type.
    ''' </summary>
    Protected Function GetListMetadataRequest() As Object
      Dim creationInfo = DeviceRestComponent.GetComponentRequestFromObjectType(DirectCast(Platform, Platforms.IP2.IP2Platform), ImportedObjectType, ListMetadataRequestName)
      If creationInfo Is Nothing Then Throw New InvalidOperationException($"No '{ListMetadataRequestName}' request found for {ImportedObjectType.FullName}")

      Dim commonFormatParameters = GetRequestFormatParameters(ListRequestName)

      Return GenericRequestFactory.CreateRequest(creationInfo.GetCreationInfo(commonFormatParameters))
    End Function

    ''' <summary>
    ''' Each top-level property is a device keyed by its index. Non-numeric keys, the
    ''' DeviceAnyIdentifier key and devices not marked persisted are skipped. Under each device,
    ''' objects are grouped by type and then by instance. Only persisted objects with a non-empty
    ''' $control (added by NormalizeListRequestResponse) and a valid remote object type become
    ''' import infos.
    ''' </summary>
    Protected Overrides Function ReadImportInfoFromListRequestResponse(response As IRestResponse) As List(Of IObjectImportInfo)
      Dim listObjectImportInfo As New List(Of IObjectImportInfo)()

      Dim responseObject = Newtonsoft.Json.Linq.JObject.Parse(response.Content)

      For Each devicePropertyToken In responseObject.Properties()
        Dim deviceIndex As Integer = -1
        'Only consider valid resource index value (numerical)
        If Integer.TryParse(devicePropertyToken.Name, deviceIndex) Then
          'Ignore None device entries and non-persisted devices
          If deviceIndex <> DeviceAnyIdentifier AndAlso JsonTools.Read(devicePropertyToken.Value, $"persisted", False) Then
            'Read the remote device information
            Dim remoteDeviceInfo As New IP2BacnetRemoteDeviceInfo()
            ObjectJsonHelper.ReadFromJToken(remoteDeviceInfo, DirectCast(devicePropertyToken.Value, JContainer), True)

            'Read each remote object and create an import info for each
            Dim objectsToken As JObject = Nothing
            If JsonTools.ReadIfAvailable(devicePropertyToken.Value, "objects", objectsToken) Then
              For Each objectTypeToken In objectsToken.Properties()
                ' OfType drops children that are not properties, so a type node that is not a JSON
                ' object contributes nothing.
                For Each objectInstanceToken In objectTypeToken.Value.OfType(Of JProperty)()
                  Dim objectIsPersisted As Boolean = JsonTools.Read(objectInstanceToken.Value, $"persisted", False)
                  Dim objectControlAttribute As String = JsonTools.Read(objectInstanceToken.Value, $"$control", String.Empty)
                  If objectIsPersisted AndAlso Not String.IsNullOrEmpty(objectControlAttribute) Then
                    Dim remoteObjectInfo As New IP2BacnetRemoteDeviceObjectInfo()
                    ObjectJsonHelper.ReadFromJToken(remoteObjectInfo, DirectCast(objectInstanceToken.Value, JContainer), True)
                    ' Object types rejected by IsValidRemoteObjectType are dropped without notice.
                    If IP.BacnetIPNetworkValueResource.IsValidRemoteObjectType(remoteObjectInfo.ObjectType.Value) Then
                      Dim importInfo = New IP2NetworkValueRemoteObjectImportInfo()

                      ' An entry keyed by DeviceUniversalIdentifier keeps that constant. An entry
                      ' keyed 12 whose instance number is 4001 gets 4001, because the key is an
                      ' index and not the instance.
                      importInfo.DeviceInstance = If(deviceIndex = DeviceUniversalIdentifier, DeviceUniversalIdentifier, remoteDeviceInfo.InstanceNumber.Value)
                      importInfo.DeviceName = remoteDeviceInfo.Name.Value
                      importInfo.DeviceDescription = remoteDeviceInfo.Description.Value
                      importInfo.DeviceAddress = remoteDeviceInfo.Address.Value 'MSTP device may have composite address 'device.subnetidentifier:networknumber.devicenumber'

                      importInfo.ObjectType = remoteObjectInfo.ObjectType.Value
                      importInfo.ObjectInstance = remoteObjectInfo.ObjectInstance.Value
                      importInfo.Name = remoteObjectInfo.ObjectName.Value
                      importInfo.Description = remoteObjectInfo.Description.Value

                      listObjectImportInfo.Add(importInfo)
                    End If
                  End If
                Next
              Next
            End If
          End If
        End If
      Next

      Return listObjectImportInfo
    End Function

    ''' <summary>
    ''' Matches on the target signature, built from device instance, object type and object
    ''' instance, and on ownership. In Device mode only resources linked to a remote device resource
    ''' count; otherwise only unlinked ones count. The same object can therefore be present in one
    ''' mode and absent in the other.
    ''' </summary>
    Public Overrides Function IsObjectInProject(importInfo As IObjectImportInfo) As Boolean
      Dim targetedObjectSignature = DirectCast(importInfo, IP2NetworkValueRemoteObjectImportInfo).FormatTargetObjectSignature()
      Return Project.ResourceManager.GetResources(Of IP2BacnetNetworkValueResource)(True).Any(Function(r) r.IsTargetingObject(targetedObjectSignature) AndAlso (If(ConfigurationOwnership = IP2RemoteObjectImportConfigurationOwnership.Device, r.GetRemoteDeviceResource IsNot Nothing, r.GetRemoteDeviceResource Is Nothing)))
    End Function

    ''' <summary>
    ''' A single match returns that resource's index, so re-importing updates it. Several matches
    ''' throw instead of picking one, and no match allocates a new index by ownership. The filter
    ''' must stay identical to the one in IsObjectInProject so that both methods agree.
    ''' </summary>
    Protected Overrides Function GetResourceIndexToImport(importInfo As IResourceImportInfo) As Integer
      Dim targetedObjectSignature = DirectCast(importInfo, IP2NetworkValueRemoteObjectImportInfo).FormatTargetObjectSignature()
      Dim candidateResources = Project.ResourceManager.GetResources(Of IP2BacnetNetworkValueResource)(True).Where(Function(r) r.IsTargetingObject(targetedObjectSignature) AndAlso (If(ConfigurationOwnership = IP2RemoteObjectImportConfigurationOwnership.Device, r.GetRemoteDeviceResource IsNot Nothing, r.GetRemoteDeviceResource Is Nothing))).ToList()
      If candidateResources.Count = 1 Then
        Return candidateResources(0).Index
      ElseIf candidateResources.Count > 1 Then
        Throw New InvalidOperationException($"Identification ambiguity. Multiple resources found in the project targeting '{targetedObjectSignature}'.")
      Else
        Return GetNextResourceIndex(DirectCast(importInfo, IP2NetworkValueRemoteObjectImportInfo))
      End If
    End Function

    ''' <summary>
    ''' Only Device ownership passes the import info on to index allocation; any value other than
    ''' the two handled ones throws.
    ''' </summary>
    Private Function GetNextResourceIndex(importInfo As IP2NetworkValueRemoteObjectImportInfo) As Integer
      Select Case ConfigurationOwnership
        Case IP2RemoteObjectImportConfigurationOwnership.Device
          Return GetNextResourceIndexOwnedByDevice(importInfo)

        Case IP2RemoteObjectImportConfigurationOwnership.NetworkValue
          Return GetNextResourceIndexNotOwnedByDevice()

        Case Else
          Throw New InvalidOperationException($"Unsupported remote object ownership: {ConfigurationOwnership}")

      End Select
    End Function

    ''' <summary>
    ''' Only newly created resources get ForceDeviceConfiguration; existing resources keep their
    ''' current flag on re-import.
    ''' </summary>
    Protected Overrides Function GetOrCreateResource(index As Integer, ByRef isNew As Boolean) As AdvancedConfigurableResource
      Dim res As AdvancedConfigurableResource = MyBase.GetOrCreateResource(index, isNew)
      If isNew Then
        res.ForceDeviceConfiguration = True
      End If
      Return res
    End Function

    ''' <summary>
    ''' In detached mode the device display name is cleared, the name is prefixed with the device
    ''' name (device "AHU" and object "Temp" give "AHU - Temp"), and the device instance comes from
    ''' the import info. In Device mode the owning device resource is found or created, and its name
    ''' and instance are copied. Both modes then set the description, the MonitorProperty operation
    ''' and the target object fields.
    ''' </summary>
    Protected Overrides Sub PrepareResourceForReading(importInfo As IResourceImportInfo, res As AdvancedConfigurableResource)
      Dim importInfoEx = DirectCast(importInfo, IP2NetworkValueRemoteObjectImportInfo)
      Dim resEx = DirectCast(res, IP2BacnetNetworkValueResource)

      If ConfigurationOwnership <> IP2RemoteObjectImportConfigurationOwnership.Device Then
        'Detach resource from the remote device (complete configuration only)
        resEx.DeviceDisplayName.Value = String.Empty
        res.Name = $"{importInfoEx.DeviceName} - {importInfoEx.Name}"
        resEx.Target.Value.DeviceInstance.Value = importInfoEx.DeviceInstance
      Else
        'Make sure that there is a remote device
        Dim remoteResIndex = BacnetIPRemoteDeviceResourceHelper.DecomposeRemoteDeviceIndexFromRemoteObjectIndex(res.Index)
        ' The device resource index is decomposed from this resource's own index, so the index
        ' chosen in GetResourceIndexToImport also fixes which device resource owns the object.
        Dim remoteRes = DirectCast(Project.ResourceManager.GetResourceInfo(GetType(IP2BacnetRemoteDeviceResource), remoteResIndex), IP2BacnetRemoteDeviceResource)
        If remoteRes Is Nothing Then
          ' A missing device resource is created inactive from the import info and saved at once.
          ' An existing one keeps its own name and instance, and these take precedence over the
          ' import info below.
          remoteRes = DirectCast(Project.ResourceManager.CreateInactiveResource(GetType(IP2BacnetRemoteDeviceResource), remoteResIndex), IP2BacnetRemoteDeviceResource)
          remoteRes.DeviceInstance.Value = importInfoEx.DeviceInstance
          remoteRes.Name = importInfoEx.DeviceName
          remoteRes.Description = importInfoEx.DeviceDescription
          remoteRes.Save()
        End If
        If resEx.GetRemoteDeviceResource Is Nothing Then
          ' The relation is added only when the resource is not already owned, so re-importing
          ' does not add a second one.
          Project.ResourceManager.AddRelation(remoteRes, res, ResourceRelationshipType.SingleOwnership)
        End If
        resEx.DeviceDisplayName.Value = remoteRes.Name
        res.Name = importInfoEx.Name
        ' The instance comes from the device resource, which can differ from the import info when
        ' that resource already existed.
        resEx.Target.Value.DeviceInstance.Value = remoteRes.DeviceInstance.Value
      End If

      res.Description = importInfoEx.Description

      resEx.Operation.Value = IP.BacnetIPNetworkValueOperation.MonitorProperty 'Always "Monitor property" operation for remote device

      resEx.Target.Value.Name.Value = importInfoEx.Name
      resEx.Target.Value.ObjectInstance.Value = importInfoEx.ObjectInstance
      resEx.Target.Value.ObjectType.Value = importInfoEx.ObjectType
    End Sub

    ''' <summary>
    ''' Builds configuration data from the GFX configuration gathered for the resource, including
    ''' the remote properties added by GatherGfxConfigurationData. When the data is missing or
    ''' empty, it throws JSonReadException instead of assigning anything.
    ''' </summary>
    Protected Overrides Sub ReadResourceFromDevice(importInfo As IResourceImportInfo, res As AdvancedConfigurableResource)
      Dim configurationData = IP2ResourceConfigurationDataHandler.CreateConfigurationDataFromGfxConfiguration(CreateVirtualDeviceGfxConfiguration(DirectCast(res, IIP2Resource)))
      If configurationData Is Nothing OrElse configurationData.IsEmpty Then Throw New JSonReadException(New JObject(), String.Empty, "No device configuration to read from")

      'Read and assign data set from device
      res.AssignConfigurationData(configurationData, True)
    End Sub

    ''' <summary>
    ''' The base gathering runs first, then one ReadBacnetRemoteProperty request per remote
    ''' property, and all results go into the same dictionary.
    ''' </summary>
    Protected Overrides Sub GatherGfxConfigurationData(res As IIP2Resource, data As Dictionary(Of IP2ConfigurationRequest, IRestResponse))
      MyBase.GatherGfxConfigurationData(res, data)

      'Add subobject attributes that can't be directly accessed (Remote Property array).
      For Each prop In DirectCast(res, IP2BacnetNetworkValueResource).GetRemoteProperties()
        GatherDataFromRequest(res, "ReadBacnetRemoteProperty", prop, data)
      Next
    End Sub
  End Class
End Namespace
