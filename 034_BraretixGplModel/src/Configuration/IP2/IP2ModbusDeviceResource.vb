' An IP2 Modbus device resource built on the generic IP Modbus device. It adds identity keys, REST
' configuration requests, runtime objects for its points and name-based point lookup. While the
' resource is being deserialized, OnPointInserting moves each incoming point that is not an
' IP2ModbusPoint out of Points and into m_PointsToConvert. OnDeserializationProcessCompleted then
' adds an IP2ModbusPoint wrapper for each of them. The identity key of the attached RS485 network
' is recorded at setup, save and network change. HasChanged therefore also reports true when that
' network's key no longer matches the recorded one.
Imports System.Net
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Import
Imports Braretix.Gpl.Model.Configuration.IP2.Resource
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.Import.IP2
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
    ''' <summary>
    ''' Represents an <see cref="IPModbusDeviceResource"/> for the IP2 platform
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate()>
    <IP2DevicePackageRequirement("com.braretix.dcaf.modbus")>
    <ResourceBlockInfo(GetType(IP2ModbusDevice))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2ModbusDeviceResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2ModbusDeviceResourceGfxJsonReader))>
    <ObjectImportHandlerProvider("ProvideImportHandler")>
    Public Class IP2ModbusDeviceResource
        Inherits IPModbusDeviceResource
        Implements IIP2Resource
        Implements ICollectionElementKeyProvider
        Implements IObjectPropertyContainerIdentityKeyDriven
        Implements IIP2RuntimeObjectsProvider
        Implements IIdentityKeyAware
        Implements IIP2PointComponentRuntimeIdProvider

#Region " Private Members "
        ''' <summary>
        ''' Identity key of the attached network as recorded by RefreshAttachedNetworkKey. It is
        ''' Nothing when there is no resource manager or AttachedNetwork is -1.
        ''' </summary>
        <NonSerialized>
        Private m_AttachedNetworkKey As String = Nothing

        ''' <summary>
        ''' Generic points held back from Points during deserialization. OnPointInserting fills it
        ''' and OnDeserializationProcessCompleted empties it.
        ''' </summary>
        <NonSerialized>
        Private m_PointsToConvert As New List(Of IPModbusPoint)

        ''' <summary>
        ''' Not serialized, so both constructors must create it, or deserialized instances would
        ''' have no handler.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

#End Region

#Region " Construction & Initialization "

        Public Sub New(index As Integer)
            MyBase.New(index)

            m_ConfigurationDataHandler = New IP2ModbusDeviceConfigurationDataHandler(Me)
        End Sub


        ''' <summary>
        ''' This constructor is required for deserialization when implementing <see cref="ISerializable" />
        ''' </summary>
        ''' <param name="info">The serialization info</param>
        ''' <param name="context">The streaming context</param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            m_ConfigurationDataHandler = New IP2ModbusDeviceConfigurationDataHandler(Me)
        End Sub


        ''' <summary>
        ''' The held points are converted only after the base completion has run. Example: two
        ''' generic points were held, so two IP2ModbusPoint wrappers are added and Points.Save runs
        ''' once. With no held points, nothing is added or saved. The Finally block clears the list
        ''' even if an add throws, so PointsToConvert falls back to Points.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)

            'We need to complete the deserialization by converting all generic points into their DC2 counterpart now
            Try
                For Each point As IPModbusPoint In m_PointsToConvert
                    ' A wrapper is an IP2ModbusPoint, so OnPointInserting lets it through instead
                    ' of holding it back again.
                    Points.Value.Add(New IP2ModbusPoint(point))
                Next point

                If m_PointsToConvert.Count > 0 Then
                    Points.Save()
                End If
            Finally
                m_PointsToConvert.Clear()
            End Try
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            ' Records the network key as it stands after base setup, so HasChanged has a baseline
            ' to compare against.
            RefreshAttachedNetworkKey()
        End Sub

        Public Overrides Sub Save()
            ' The key is refreshed only after the base save, so it becomes the new baseline.
            ' HasAttachedNetworkKeyChanged is then false until the network's key changes again.
            MyBase.Save()
            'Save the key after the Save operation
            RefreshAttachedNetworkKey()
        End Sub

        Public Overrides Function HasChanged() As Boolean
            ' True if the base reports a change or the attached network's current key differs from
            ' the recorded one.
            Return MyBase.HasChanged() OrElse HasAttachedNetworkKeyChanged()
        End Function
#End Region

#Region " Shared Properties "

        ''' <summary>
        ''' Overridden only to attach IdentityKeyRelatedProperty, which marks the name as part of
        ''' the identity key.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

#End Region

#Region " Identity "
        ''' <summary>
        ''' The runtime type name, so a subclass gets its own family.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return Me.GetType().Name
            End Get
        End Property

        Private ReadOnly Property IComponentFormatParameterProvider_FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return Me.GetComponentFormatParameters()
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        ''' <summary>
        ''' Reads through the GetKey implementation, so Key and GetKey always return the same value.
        ''' </summary>
        Private ReadOnly Property IIdentityKeyAware_Key As String Implements IIdentityKeyAware.Key
            Get
                Return IObjectPropertyContainerIdentityKeyDriven_GetKey()
            End Get
        End Property

        Private Function IObjectPropertyContainerIdentityKeyDriven_GetKey() As String Implements IIdentityKeyProvider.GetKey
            Return Me.GetResourceIdentityKey()
        End Function

        Private Sub IIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
            Me.ValidateResourceIdentityKey()
        End Sub

        Private Function IIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
            Return Me.GetResourceIdentityKeySiblings()
        End Function

        Private Function IObjectPropertyContainerIdentityKeyDriven_GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
            Return Me.GetResourceIdentityKeyRelatedProperties()
        End Function

        Private Sub IIdentityKeyAware_SetKey(key As String) Implements IIdentityKeyAware.SetKey
            Me.SetResourceIdentityKey(key)
        End Sub

#End Region

#Region " Specific Properties "
        ''' <summary>
        ''' Overridden only to attach a zero-decimal NumericPrecision to the inherited timeout.
        ''' </summary>
        <NumericPrecision(0)>
        Public Overrides ReadOnly Property RequestTimeout As Network.Data.PropertyWithUnits(Of Single)
            Get
                Return MyBase.RequestTimeout
            End Get
        End Property

#End Region

#Region " Override Methods from Resource classes "
        Public Overrides ReadOnly Property SupportsResourcesReference As Boolean
            Get
                ' Resource references are disabled here. OnPointInserted clears each point's
                ' ResourceReference to match.
                Return False
            End Get
        End Property
#End Region

#Region " Methods "


        ''' <summary>
        ''' Looks up the platform's ReadPointsMetadata REST command for this device and returns
        ''' Nothing if it has none. The DirectCast throws if DevicePlatform is not an IP2Platform.
        ''' NotFound is added to the supported status codes, and the body is set to Nothing so the
        ''' request sends no payload.
        ''' </summary>
        Private Function CreatePointsMetadataReadRequest() As IP2ConfigurationRequest
            Dim requestFromObject = DeviceRestComponent.GetComponentRequestFromObject(DirectCast(DevicePlatform, IP2Platform), Me, NameOf(IIP2RestCommandComponent.ReadPointsMetadata))

            If requestFromObject Is Nothing Then
                Return Nothing
            End If

            Dim creationInfo As GenericRequestCreationInfo = requestFromObject.GetCreationInfo(Me)
            creationInfo.SupportedHttpStatusCodes.Add(HttpStatusCode.NotFound)
            creationInfo.Body = Nothing

            Dim request = New IP2ConfigurationRequest(creationInfo, New IP2ResourceConfigurationContext(Me))

            Return request
        End Function

        ''' <summary>
        ''' Returns a copy of the held points while any are waiting for conversion, otherwise a copy
        ''' of Points. Callers cannot change either list through the result.
        ''' </summary>
        Public ReadOnly Property PointsToConvert As List(Of IPModbusPoint)
            Get
                If m_PointsToConvert.Count > 0 Then
                    Return m_PointsToConvert.ToList()
                Else
                    Return Points.Value.ToList()
                End If
            End Get
        End Property

#End Region

#Region " Block Integration "

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2ConfigurableResource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' Never returns Nothing. The list is empty when no write request can be built.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurableResource.ProvideWriteRequests
            Dim res As New List(Of IP2ConfigurationRequest)
            Dim request = Me.CreateDeviceConfigurationWriteRequest()

            If request IsNot Nothing Then
                res.Add(request)
            End If

            Return res
        End Function

        ''' <summary>
        ''' The device configuration read comes first and the points metadata read second. Either
        ''' may be absent, so the list holds zero to two requests.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurableResource.ProvideReadRequests
            Dim res As New List(Of IP2ConfigurationRequest)

            Dim request = Me.CreateDeviceConfigurationReadRequest()

            If request IsNot Nothing Then
                res.Add(request)
            End If

            'Append the request to read the points metadata
            Dim pointsMetadataRequest = CreatePointsMetadataReadRequest()

            If pointsMetadataRequest IsNot Nothing Then
                res.Add(pointsMetadataRequest)
            End If

            Return res
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurableResource.ProvideDeleteRequests
            Dim res As New List(Of IP2ConfigurationRequest)
            Dim request = Me.CreateDeviceConfigurationDeleteRequest()
            If request IsNot Nothing Then
                res.Add(request)
            End If

            Return res
        End Function
#End Region

#Region " Collection Integration "
        ''' <summary>
        ''' Matches by reference, so only this resource's own Points list is supported.
        ''' </summary>
        Public Function CanProvideElementKey(collection As IList) As Boolean Implements ICollectionElementKeyProvider.CanProvideElementKey
            Return (collection Is Me.Points.Value)
        End Function

        ''' <summary>
        ''' Finds the element by reference and returns its Name. Returns an empty string when the
        ''' element is not in the list, and throws for any other collection.
        ''' </summary>
        Private Function GetElementKey(collection As IList, element As Object) As String Implements ICollectionElementKeyProvider.GetElementKey
            If Not CanProvideElementKey(collection) Then
                Throw New ArgumentException($"Invalid {"collection"} argument. The {"collection"} is not supported by the {Me.GetType().Name}")
            End If
            If (collection Is Me.Points.Value) Then
                Dim point = Me.Points.Value.FirstOrDefault(Function(p) p Is element)
                If point IsNot Nothing Then
                    Return point.Name.Value
                End If
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Matches names case-insensitively, so the key "temp" finds a point named "Temp". If
        ''' several names match, the first in list order wins. Returns Nothing when none match.
        ''' </summary>
        Private Function GetElementFromKey(collection As IList, key As String) As Object Implements ICollectionElementKeyProvider.GetElementFromKey
            If Not CanProvideElementKey(collection) Then
                Throw New ArgumentException($"Invalid {"collection"} argument. The {"collection"} is not supported by the {Me.GetType().Name}")
            End If
            If (collection Is Me.Points.Value) Then
                Dim point = Me.Points.Value.FirstOrDefault(Function(p) String.Equals(p.Name.Value, key, StringComparison.InvariantCultureIgnoreCase))
                If point IsNot Nothing Then
                    Return point
                End If
            End If
            Return Nothing
        End Function

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' The baseline follows the newly attached network, so switching networks alone does not
        ''' make HasAttachedNetworkKeyChanged true.
        ''' </summary>
        Protected Overrides Sub OnAttachedNetworkChanged()
            MyBase.OnAttachedNetworkChanged()

            'When the network changes we need to keep track of it
            RefreshAttachedNetworkKey()
        End Sub

        ''' <summary>
        ''' Acts only during deserialization. An IP2ModbusPoint is inserted normally; any other
        ''' point is held in m_PointsToConvert and its insertion is cancelled.
        ''' </summary>
        Protected Overrides Sub OnPointInserting(sender As Object, e As CancelPowerListEventArgs(Of IPModbusPoint))
            MyBase.OnPointInserting(sender, e)

            If Not InDeserializationProcess Then
                Return
            End If

            If TypeOf e.Element Is IP2ModbusPoint Then Return

            m_PointsToConvert.Add(e.Element)
            e.Cancel = True
        End Sub

        Protected Overrides Sub OnPointInserted(sender As Object, e As PowerListEventArgs(Of IPModbusPoint))
            MyBase.OnPointInserted(sender, e)
            'Add custom numeric format on update interval
            e.Element.UpdateInterval.AddAttribute(New NumericPrecisionAttribute(0))
            e.Element.ResourceReference.Value.Clear()
        End Sub

#End Region

        ''' <summary>
        ''' Returns the first point whose Id equals HeartbeatPoint, or Nothing if no point matches.
        ''' </summary>
        Public Function GetHeartbeatPoint() As IPModbusPoint
            Return Me.Points.Value.FirstOrDefault(Function(p) p.Id.Value = Me.HeartbeatPoint.Value)
        End Function

        ''' <summary>
        ''' AttachedNetwork is -1 when no network is attached; otherwise it is one greater than the
        ''' lookup index. Example: AttachedNetwork 2 looks up the network resource at index 1.
        ''' </summary>
        Public Function GetAttachedNetwork() As IP2ModbusRS485NetworkResource
            If ResourceManager Is Nothing Then Return Nothing

            If Me.AttachedNetwork.Value = -1 Then Return Nothing

            Return DirectCast(Me.ResourceManager.GetResourceInfo(GetType(IP2ModbusRS485NetworkResource), Me.AttachedNetwork.Value - 1, True), IP2ModbusRS485NetworkResource)
        End Function

#Region " Attached Network Key "
        ''' <summary>
        ''' The null-conditional stores Nothing when no network resolves.
        ''' </summary>
        Private Sub RefreshAttachedNetworkKey()
            Me.m_AttachedNetworkKey = GetAttachedNetwork()?.GetResourceIdentityKey()
        End Sub

        Private Function HasAttachedNetworkKeyChanged() As Boolean
            Dim previous As String = Me.m_AttachedNetworkKey
            Dim current As String = GetAttachedNetwork()?.GetResourceIdentityKey()
            ' Compared case-insensitively, so a change of letter case alone does not count. Two
            ' Nothing values are equal, so staying detached is also no change.
            Return Not String.Equals(previous, current, StringComparison.InvariantCultureIgnoreCase)
        End Function
#End Region

#Region " Runtime Object Integration "
        ''' <summary>
        ''' Builds one runtime object per point. Its path is the base URI of the Write REST command
        ''' followed by "/points/" and the point's encoded name. The DirectCast expects every point
        ''' to be an IP2ModbusPoint, which the deserialization conversion provides for loaded
        ''' points.
        ''' </summary>
        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            Dim runtimeObjects As IP2RuntimeObjectCollection = New IP2RuntimeObjectCollection()
            'Get the base URI of the "Write" Rest command
            Dim resourceBaseUri = Me.GetRuntimeObjectPathFromRequest(NameOf(IIP2RestCommandComponent.Write))

            For Each point In Me.Points.Value

                Dim identifier = Me.GetPointRuntimeObjectIdentifier(DirectCast(point, IP2ModbusPoint))

                'Get a unique path for each object
                Dim objectPath = $"{resourceBaseUri}/points/{point.Name.Value.GetEncodedKey()}"

                Dim runtimeObject = Me.CreateRuntimeObject(identifier, objectPath)

                runtimeObject.Name.Value = point.Name.Value

                runtimeObjects.Add(runtimeObject)
            Next point

            Return runtimeObjects
        End Function

        ''' <summary>
        ''' Retrieves the <see cref="IIP2RuntimeObjectIdentifier"/> of the provided <paramref name="point"/>
        ''' </summary>
        ''' <param name="point">The point for which to retrieve its runtime identifier</param>
        ''' <returns>A <see cref="IIP2RuntimeObjectIdentifier"/> used to uniquely identify the runtime object for this point on this device at runtime</returns>
        Public Function GetPointRuntimeObjectIdentifier(point As IP2ModbusPoint) As IIP2RuntimeObjectIdentifier
            ' Combines the ModbusPoint object type, this resource's Index and the point's Id into
            ' a single identifier.
            Return New IP2RuntimeObjectModuleBasedIdentifier(IP2RuntimeObjectType.ModbusPoint, Me.Index, point.Id.Value)
        End Function

        Private Function GetPointRuntimeId(point As IIPPointComponent) As Integer Implements IIP2PointComponentRuntimeIdProvider.GetPointRuntimeId
            ' The runtime id is taken from the identifier; GetPointIdFromRuntimeId reverses this.
            Return Me.GetPointRuntimeObjectIdentifier(DirectCast(point, IP2ModbusPoint)).Id
        End Function

        Private Function GetPointIdFromRuntimeId(runtimeId As Integer) As Integer Implements IIP2PointComponentRuntimeIdProvider.GetPointIdFromRuntimeId
            Dim resourceIndex, pointId As Integer
            ' DecodeId splits the runtime id into resource index and point id. The resource index
            ' is discarded.
            IP2RuntimeObjectModuleBasedIdentifier.DecodeId(runtimeId, resourceIndex, pointId)
            Return pointId
        End Function

#End Region

#Region " Import Integration "

        ''' <summary>
        ''' Named by the ObjectImportHandlerProvider attribute on the class. Each call returns a new
        ''' handler for the given project.
        ''' </summary>
        Private Shared Function ProvideImportHandler(project As Project) As ImportHandler
            Return New IP2ModbusDeviceImportHandler(project)
        End Function

#End Region

    End Class
End Namespace
