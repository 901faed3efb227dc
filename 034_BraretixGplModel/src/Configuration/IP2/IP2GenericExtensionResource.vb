' Models a generic extension resource on an IP2 device and turns it into the REST requests and
' runtime objects that the synchronization layer consumes. Both constructors, by index and by
' deserialization, attach a configuration data handler bound to the generic extension analyzer.
' Each Provide*Requests function builds a fresh list from shared IP2ResourceExtensions helpers and
' skips any request that comes back as Nothing. Reads also add a points-metadata request. The
' Points collection is exposed by key for collection tooling, and each point becomes a runtime
' object whose path is the resource's Write path plus the encoded point key.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.IPStateMachine
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Network.Data.Xml
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Configuration
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Shared.Collections
Imports Microsoft.VisualBasic.CompilerServices

Namespace Configuration.IP2

  ''' <summary>
  ''' Hold a generic extension resource on a device. 
  ''' </summary>

  <Serializable>
  <Platforms.PlatformInheritedSurrogate>
  <IP2DevicePackageRequirement("com.braretix.dcaf.subnet", "2.3")>
  <ResourceBlockInfo(GetType(Shapes.Blocks.IP2.IP2GenericExtension))> _
  <PlatformResource(GetType(Platforms.IP2.IP2Platform))>
  <ObjectJsonWriter(GetType(Synchronization.IP2GenericExtensionResourceGfxJsonWriter))>
  <ObjectJsonReader(GetType(Synchronization.IP2GenericExtensionResourceGfxJsonReader))>
  Public Class IP2GenericExtensionResource
    Inherits IP.IPGenericExtensionResource
    Implements IIP2Resource
    Implements [Shared].Collections.ICollectionElementKeyProvider
    Implements IIP2RuntimeObjectsProvider

    ''' <summary>
    ''' The handler is not serialized, so both constructors must rebuild it; otherwise a
    ''' deserialized instance would expose Nothing through ConfigurationDataHandler.
    ''' </summary>
    <NonSerialized>
    Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler
    ''' <summary>
    ''' This is private and reachable only through the interface; it delegates entirely to the
    ''' shared extension helper.
    ''' </summary>
    Private ReadOnly Property FormatParameters As Dictionary(Of String, DeviceTemplates.ComponentFormatParameter) Implements DeviceTemplates.IComponentFormatParameterProvider.FormatParameters
      Get
        Return Resource.Extensions.IP2ResourceExtensions.GetComponentFormatParameters(Me)
      End Get
    End Property
    Private ReadOnly Property Id As String Implements Synchronization.IGfxConfigurableObject.Id
      Get
        Return Resource.Extensions.IP2ResourceExtensions.GetResourceConfigurationId(Me)
      End Get
    End Property
    ''' <summary>
    ''' After either constructor has run this is never Nothing, because both assign the backing
    ''' field.
    ''' </summary>
    Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
      Get
        Return m_ConfigurationDataHandler
      End Get
    End Property
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)

      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2GenericExtensionGfxConfigurationAnalyzer)(Me)
    End Sub
    ''' <summary>
    ''' This is the deserialization constructor; it recreates the non-serialized handler after the
    ''' base class has restored the serialized state.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)

      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2GenericExtensionGfxConfigurationAnalyzer)(Me)
    End Sub

    ''' <summary>
    ''' Populate a list of requests used to send a device configuration update to the hardware.
    ''' </summary>
    ''' <returns></returns>
    Public Function ProvideWriteRequests() As List(Of Synchronization.IP2ConfigurationRequest) Implements Synchronization.IIP2ConfigurationRequestProvider.ProvideWriteRequests
      Dim requests As New List(Of Synchronization.IP2ConfigurationRequest)

      Dim request As Synchronization.IP2ConfigurationRequest
      ' The helper may return Nothing, and in that case the caller receives an empty list rather
      ' than a list holding Nothing.
      request = Resource.Extensions.IP2ResourceExtensions.CreateDeviceConfigurationWriteRequest(Me)
      If Not request Is Nothing Then
        requests.Add(request)
      End If

      Return requests
    End Function
    ''' <summary>
    ''' Populate a list of requests used to send a device configuration reading request to the hardware.
    ''' </summary>
    ''' <returns></returns>
    Public Function ProvideReadRequests() As List(Of Synchronization.IP2ConfigurationRequest) Implements Synchronization.IIP2ConfigurationRequestProvider.ProvideReadRequests
      Dim requests As New List(Of Synchronization.IP2ConfigurationRequest)

      ' The order matters: the configuration read comes first and the points-metadata read second,
      ' so when both exist the list has two entries in that sequence.
      Dim configurationRequest As Synchronization.IP2ConfigurationRequest = Resource.Extensions.IP2ResourceExtensions.CreateDeviceConfigurationReadRequest(Me)
      If Not configurationRequest Is Nothing Then
        requests.Add(configurationRequest)
      End If

      'Read the points metadata 
      Dim pointsRequest As Synchronization.IP2ConfigurationRequest = CreatePointsMetadataReadRequest()
      If Not pointsRequest Is Nothing Then
        requests.Add(pointsRequest)
      End If

      Return requests
    End Function
    ''' <summary>
    ''' This returns Nothing when no "ReadPointsMetadata" component request is found for this object
    ''' on its platform, and ProvideReadRequests then skips it.
    ''' </summary>
    Private Function CreatePointsMetadataReadRequest() As Synchronization.IP2ConfigurationRequest
      Dim requestInfo_In As DeviceTemplates.DeviceRestComponentRequestInfo = DeviceTemplates.DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "ReadPointsMetadata")
      If requestInfo_In Is Nothing Then Return Nothing
      Dim creationInfo As GenericRequestCreationInfo = requestInfo_In.GetCreationInfo(Me)
      ' 404 NotFound is added to the supported status codes, so a device reply of NotFound for the
      ' metadata is not treated like other unsupported codes.
      creationInfo.SupportedHttpStatusCodes.Add(Net.HttpStatusCode.NotFound)
      ' The body is cleared so the read carries no payload, whatever the template's creation info
      ' held.
      creationInfo.Body = Nothing
      Dim contextFOR_In As New Synchronization.IP2ResourceConfigurationContext(Me)
      Return New Synchronization.IP2ConfigurationRequest(creationInfo, contextFOR_In)
    End Function
    ''' <summary>
    ''' Populate a list of requests used to delete a device configuration.
    ''' </summary>
    ''' <returns></returns>
    Public Function ProvideDeleteRequests() As List(Of Synchronization.IP2ConfigurationRequest) Implements Synchronization.IIP2ConfigurationRequestProvider.ProvideDeleteRequests
      Dim requests As New List(Of Synchronization.IP2ConfigurationRequest)

      Dim request As Synchronization.IP2ConfigurationRequest
      ' A delete yields at most one request, with the same Nothing-skipping rule as writes.
      request = Resource.Extensions.IP2ResourceExtensions.CreateDeviceConfigurationDeleteRequest(Me)
      If Not request Is Nothing Then
        requests.Add(request)
      End If

      Return requests
    End Function
    Public Function CanProvideElementKey(collection As IList) As Boolean Implements ICollectionElementKeyProvider.CanProvideElementKey

      ' This is a reference comparison, so only the exact Points.Value list instance qualifies; an
      ' equal copy of it returns False.
      If collection Is Points.Value Then Return True

      Return False
    End Function
    Private Function GetElementKey(collection As IList, element As Object) As String Implements ICollectionElementKeyProvider.GetElementKey

      ' Any other collection is rejected with an ArgumentException before lookup.
      If Not CanProvideElementKey(collection) Then Throw New ArgumentException(String.Format("Invalid {0} argument. The {1} is not supported by the {2}", NameOf(collection), NameOf(collection), Me.GetType.Name))

      If collection Is Points.Value Then
        ' The element is matched by reference; an element not in the list yields String.Empty
        ' rather than an exception.
        Dim point = Points.Value.FirstOrDefault(Function(p) p Is element)
        If Not point Is Nothing Then Return point.Key
      End If

      Return String.Empty
    End Function
    Private Function GetElementFromKey(collection As IList, key As String) As Object Implements ICollectionElementKeyProvider.GetElementFromKey
      If Not CanProvideElementKey(collection) Then Throw New ArgumentException(String.Format("Invalid {0} argument. The {1} is not supported by the {2}", NameOf(collection), NameOf(collection), Me.GetType.Name))

      If collection Is Points.Value Then
        ' Keys match case-insensitively under the invariant culture, so "A1" and "a1" find the
        ' same point, and the first such point wins.
        Dim point = Points.Value.FirstOrDefault(Function(p) String.Equals(p.Key, key, StringComparison.InvariantCultureIgnoreCase))
        If Not point Is Nothing Then Return point
      End If
      Return Nothing
    End Function
    Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
      Dim result As New IP2RuntimeObjectCollection()

      ' The Write path is resolved once and shared by every point in the loop.
      Dim writePath As String = Resource.Extensions.IP2ResourceExtensions.GetRuntimeObjectPathFromRequest(Me, "Write")

      For Each point In Points.Value
        'Add the runtime object for the point
        Dim id_FOR_In As IIP2RuntimeObjectIdentifier = GetPointRuntimeObjectIdentifier(point)
        ' For example, a writePath of "base" and an encoded key of "k1" give "base/points/k1"; the
        ' key is encoded so that it forms a single path segment.
        Dim path_FOR_In As String = String.Format("{0}/points/{1}", writePath, Resource.Extensions.IP2ResourceExtensions.GetEncodedKey(point.Key))
        Dim runtimeObject As IP2RuntimeObject = Resource.Extensions.IP2ResourceExtensions.CreateRuntimeObject(Me, id_FOR_In, path_FOR_In)
        runtimeObject.Name.Value = point.Name.Value
        result.Add(runtimeObject)
      Next

      Return result
    End Function
    Public Function GetPointRuntimeObjectIdentifier(point As IP2GenericExtensionPoint) As IIP2RuntimeObjectIdentifier
      ' The identifier combines this resource's Index with the point Id, so equal point Ids on two
      ' extension resources stay distinct.
      Return New IP2RuntimeObjectModuleBasedIdentifier(IP2RuntimeObjectType.GenericExtensionPoint, Index, point.Id.Value)
    End Function
  End Class
End Namespace
