' Adapts an M-Bus device resource to the IP2 platform. It builds the configuration write, read and
' delete requests for the device, publishes the device and each of its points as runtime objects,
' and lets its points collection be addressed by point name. Identity-key work is delegated to
' resource extension methods, and ObjectName is marked as part of the key. Both constructors,
' including the deserialization one, create the configuration data handler, because that field is
' not serialized. A point runtime id is built from the resource Index and the point Id, and
' GetPointIdFromRuntimeId decodes only the point part back out.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.MBus
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Fluent

Namespace Model.Configuration.IP2.MBus
''' <summary>
''' M-Bus device (IP2)
''' </summary>
<Serializable>
<PlatformInheritedSurrogate()>
<IP2DevicePackageRequirement("com.braretix.dcaf.mbus")>
<ResourceBlockInfo(GetType(IP2MBusDevice))>
<PlatformResource(GetType(IP2Platform))>
<ObjectJsonWriter(GetType(Synchronization.MBus.IP2MBusDeviceResourceGfxJsonWriter))>
<ObjectJsonReader(GetType(Synchronization.MBus.IP2MBusDeviceResourceGfxJsonReader))>
<Configuration.Import.ObjectImportHandlerProvider("ProvideImportHandler")>
Public Class IP2MBusDeviceResource
    Inherits MBusDeviceResource
    Implements IIP2Resource, ICollectionElementKeyProvider, IObjectPropertyContainerIdentityKeyDriven, IIP2RuntimeObjectsProvider, IIdentityKeyAware, IIP2PointComponentRuntimeIdProvider

    ''' <summary>
    ''' NonSerialized, so deserialization leaves this field as Nothing; each constructor recreates
    ''' it, and ConfigurationDataHandler only returns it.
    ''' </summary>
    <NonSerialized>
    Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

    ''' <inheritdoc/>
    <IdentityKeyRelatedProperty(True)>
    Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
        Get
            ' Overridden only to attach IdentityKeyRelatedProperty(True), which marks the name as
            ' part of the identity key; the value is still the base property.
            Return MyBase.ObjectName
        End Get
    End Property

    ''' <inheritdoc/>
    Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyProvider.IdentityFamily
        Get
            ' The family is the runtime type name, so a subclass of this resource reports its own
            ' family rather than this class's name.
            Return Me.GetType().Name
        End Get
    End Property

    ''' <inheritdoc/>
    Private ReadOnly Property FormatParameters As Dictionary(Of String, DeviceTemplates.ComponentFormatParameter) Implements DeviceTemplates.IComponentFormatParameterProvider.FormatParameters

        Get
            Return Me.GetComponentFormatParameters()
        End Get

    End Property

    ''' <inheritdoc/>
    Private ReadOnly Property Id As String Implements Synchronization.IGfxConfigurableObject.Id
        Get
            Return Me.GetResourceConfigurationId()
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the polling period that represents the time interval between two reads on the M-Bus device.
    ''' </summary>
    <NumericPrecision(0)>
    Public Overrides ReadOnly Property PollingPeriod As PropertyWithUnits(Of Integer)
        Get
            ' Overridden only to add NumericPrecision(0), so the polling period is handled as a
            ' whole number; storage stays in the base class.
            Return MyBase.PollingPeriod
        End Get
    End Property

    Public Overrides ReadOnly Property IsManufacturerIdSupported As Boolean
        Get
            ' Always False for this resource, reporting the manufacturer id as unsupported; the
            ' JSON attribute provider also hides ManufacturerId.
            Return False
        End Get
    End Property

    ''' <inheritdoc/>
    Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
        Get
            Return m_ConfigurationDataHandler
        End Get
    End Property

    ''' <inheritdoc/>
    Private ReadOnly Property Key As String Implements IIdentityKeyAware.Key
        Get
            Return Me.IObjectPropertyContainerIdentityKeyDriven_GetKey()
        End Get
    End Property

    ''' <summary>
    ''' Instantiates a new <see cref="IP2MBusDeviceResource"/>.
    ''' </summary>
    ''' <param name="index">The index of the resource.</param>
    Public Sub New(index As Integer)
        MyBase.New(index)

        ' The handler is given this instance and is created after the base constructor has
        ' finished initializing the resource.
        m_ConfigurationDataHandler = New IP2MBusDeviceConfigurationDataHandler(Me)
    End Sub

    ''' <inheritdoc/>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.new(info, context)

        ' Needed here as well as in the index constructor, because the NonSerialized handler is
        ' not restored from the stream.
        m_ConfigurationDataHandler = New IP2MBusDeviceConfigurationDataHandler(Me)
    End Sub

    ''' <inheritdoc/>
    Private Function IObjectPropertyContainerIdentityKeyDriven_GetKey() As String Implements IIdentityKeyProvider.GetKey
        Return Me.GetResourceIdentityKey()
    End Function

    ''' <inheritdoc/>
    Private Sub ValidateKey() Implements IIdentityKeyDriven.ValidateKey
        Me.ValidateResourceIdentityKey()
    End Sub

    ''' <inheritdoc/>
    Private Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
        Return Me.GetResourceIdentityKeySiblings()
    End Function

    ''' <inheritdoc/>
    Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
        Return Me.GetResourceIdentityKeyRelatedProperties()
    End Function

    ''' <inheritdoc/>
    Private Sub SetKey(key As String) Implements IIdentityKeyAware.SetKey
        Me.SetResourceIdentityKey(key)
    End Sub

    ''' <inheritdoc/>
    Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideWriteRequests
        Dim writeConfigurationRequests = New List(Of IP2ConfigurationRequest)

        Dim configurationRequest = Me.CreateDeviceConfigurationWriteRequest()
        ' When the helper yields no request, the list is returned empty rather than holding a
        ' Nothing entry.
        If (configurationRequest IsNot Nothing) Then
            writeConfigurationRequests.Add(configurationRequest)
        End If

        Return writeConfigurationRequests
    End Function

    ''' <inheritdoc/>
    Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideReadRequests
        Dim readConfigurationRequests = New List(Of IP2ConfigurationRequest)

        Dim configurationRequest = Me.CreateDeviceConfigurationReadRequest()
        If (configurationRequest IsNot Nothing) Then
            readConfigurationRequests.Add(configurationRequest)
        End If

        ' The points metadata request is appended after the device read, so the list has zero, one
        ' or two entries, in that order.
        configurationRequest = CreatePointsMetadataReadRequest()
        If (configurationRequest IsNot Nothing) Then
            readConfigurationRequests.Add(configurationRequest)
        End If

        Return readConfigurationRequests
    End Function

    Private Function CreatePointsMetadataReadRequest() As IP2ConfigurationRequest
        ' Looks up the "ReadPointsMetadata" REST component for this resource on its IP2 platform;
        ' when none exists, no metadata request is added.
        Dim deviceInfoComponent = DeviceTemplates.DeviceRestComponent.GetComponentRequestFromObject(CType(Me.DevicePlatform, IP2Platform), Me, "ReadPointsMetadata")
        If (deviceInfoComponent Is Nothing) Then
            Return Nothing
        End If

        Dim deviceInfoRequestCreationInfo = deviceInfoComponent.GetCreationInfo(Me)
        ' NotFound is added to the supported status codes so a 404 answer counts as a supported
        ' outcome, and the body is cleared because this is a read.
        deviceInfoRequestCreationInfo.SupportedHttpStatusCodes.Add(Net.HttpStatusCode.NotFound)
        deviceInfoRequestCreationInfo.Body = Nothing

        Dim context = New IP2ResourceConfigurationContext(Me)
        Return New IP2ConfigurationRequest(deviceInfoRequestCreationInfo, context)
    End Function

    ''' <inheritdoc/>
    Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideDeleteRequests
        Dim deleteConfigurationRequests = New List(Of IP2ConfigurationRequest)

        Dim configurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
        If (configurationRequest IsNot Nothing) Then
            deleteConfigurationRequests.Add(configurationRequest)
        End If

        Return deleteConfigurationRequests
    End Function

    ''' <inheritdoc/>
    Public Function CanProvideElementKey(collection As System.Collections.IList) As Boolean Implements ICollectionElementKeyProvider.CanProvideElementKey
        ' Reference comparison: only the very list held by Points qualifies, so a copy of it is
        ' rejected and the two key methods below throw ArgumentException.
        Return (collection Is Me.Points.Value)
    End Function

    ''' <inheritdoc/>
    Private Function GetElementKey(collection As System.Collections.IList, element As Object) As String Implements ICollectionElementKeyProvider.GetElementKey
        If (Not CanProvideElementKey(collection)) Then
            Throw New ArgumentException(String.Format("Invalid {0} argument. The {1} is not supported by the {2}", "collection", "collection", Me.GetType().Name))
        End If

        If (collection Is Me.Points.Value) Then
            ' Elements are matched by reference, so the element must be the same instance stored
            ' in Points.
            Dim point = Me.Points.Value.FirstOrDefault(Function(p) p Is element)

            If (point IsNot Nothing) Then
                Return DirectCast(point, MBusPoint).Name.Value
            End If
        End If

        ' Reached when the element is not in Points; the caller gets an empty key instead of an
        ' exception.
        Return String.Empty
    End Function

    ''' <inheritdoc/>
    Private Function GetElementFromKey(collection As System.Collections.IList, key As String) As Object Implements ICollectionElementKeyProvider.GetElementFromKey
        If (Not CanProvideElementKey(collection)) Then
            Throw New ArgumentException(String.Format("Invalid {0} argument. The {1} is not supported by the {2}", "collection", "collection", Me.GetType().Name))
        End If

        If (collection Is Me.Points.Value) Then
            ' Names are compared ignoring case under the invariant culture, so key "flow" finds a
            ' point named "Flow"; if two names differ only by case, the first one in the list
            ' wins.
            Dim point = Me.Points.Value.FirstOrDefault(Function(schedule) String.Equals(schedule.Name.Value, key, StringComparison.InvariantCultureIgnoreCase))

            If (point IsNot Nothing) Then
                Return point
            End If
        End If

        Return Nothing
    End Function

    ''' <inheritdoc/>
    Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
        ' The collection starts with the device's own runtime object, built from the "Write"
        ' request, and then gets one object per point.
        Dim runtimeObjects = New IP2RuntimeObjectCollection({Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.MbusDevice, "Write")})

        Dim runtimeRootPath = Me.GetRuntimeObjectPathFromRequest("Write")

        ' The DirectCast needs Points.Value to be a PowerList(Of MBusPoint), and each point is
        ' cast to IP2MBusPoint, so a point of another type throws InvalidCastException.
        For Each point In DirectCast(Me.Points.Value, PowerList(Of MBusPoint))
            Dim runtimeId = GetPointRuntimeObjectIdentifier(CType(point, IP2MBusPoint))
            ' Each point path is the device root path followed by "/points/" and the encoded point
            ' name; for root "R" and point "P1" this gives "R/points/" plus the encoded form of
            ' "P1".
            Dim runtimePath = String.Format("{0}/points/{1}", runtimeRootPath, point.Name.Value.GetEncodedKey())
            Dim runtimeObject = Me.CreateRuntimeObject(runtimeId, runtimePath)
            runtimeObject.Name.Value() = point.Name.Value
            runtimeObjects.Add(runtimeObject)
        Next

        Return runtimeObjects
    End Function

    Public Overloads Function GetPointRuntimeObjectIdentifier(point As IP2MBusPoint) As IIP2RuntimeObjectIdentifier
        ' The identifier combines the M-Bus point type, this resource's Index as the module part
        ' and the point's Id.
        Return New IP2RuntimeObjectModuleBasedIdentifier(IP2RuntimeObjectType.MbusPoint, Me.Index, point.Id.Value)
    End Function

    Private Function GetPointRuntimeId(point As IIPPointComponent) As Integer Implements IIP2PointComponentRuntimeIdProvider.GetPointRuntimeId
        ' The cast requires an IP2MBusPoint; any other IIPPointComponent throws
        ' InvalidCastException.
        Return Me.GetPointRuntimeObjectIdentifier(CType(point, IP2MBusPoint)).Id()
    End Function

    Private Function GetPointIdFromRuntimeId(runtimeId As Integer) As Integer Implements IIP2PointComponentRuntimeIdProvider.GetPointIdFromRuntimeId
        Dim moduleIndex As Integer
        Dim pointId As Integer
        ' DecodeId splits the runtime id into module index and point id; the module index is
        ' discarded and is not checked against this resource's Index.
        IP2RuntimeObjectModuleBasedIdentifier.DecodeId(runtimeId, moduleIndex, pointId)
        Return pointId
    End Function

    Private Shared Function ProvideImportHandler(project As Project) As Configuration.Import.ImportHandler
        ' The class attribute ObjectImportHandlerProvider("ProvideImportHandler") refers to this
        ' method by name, so renaming it breaks that link.
        Return New Global.Braretix.Gpl.Configuration.Import.IP2.IP2MBusDeviceImportHandler(project)
    End Function
End Class
End Namespace
