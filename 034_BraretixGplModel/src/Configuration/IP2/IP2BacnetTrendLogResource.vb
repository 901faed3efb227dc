' Adapts a BACnet trend log resource to the IP2 platform. The class inherits the BACnet trend log
' behaviour and adds a generic configuration data handler built around the trend-log analyzer. It
' delegates identity-key duties to the resource identity helpers and wraps each device
' configuration write, read or delete request in a list. Trend log records are read live from the
' device's REST graphics service, using a history name looked up from the displayed index. Both
' constructors create the configuration data handler because that field is not serialized.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP.BacnetExtensions
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP.Extensions
Imports Braretix.Gpl.Model.Platforms.IP2.Rest
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data



Namespace Configuration.IP2

   ''' <summary>
   ''' Implements a BACnet Trend Log resource
   ''' </summary>
<ObjectJsonWriter(GetType(IP2TrendLogResourceGfxJsonWriter))>
<ObjectJsonReader(GetType(IP2TrendLogResourceGfxJsonReader))>
<ResourceBlockInfo(GetType(LiveTrendLog))>
<Serializable()> <PlatformInheritedSurrogate()>
<IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
<PlatformResource(GetType(IP2Platform))>
Public Class IP2BacnetTrendLogResource : Inherits BacnetIPTrendLogResource : Implements IIP2Resource, IIdentityKeyDriven, IObjectPropertyContainerIdentityKeyDriven, IIP2RuntimeObjectsProvider

   ''' <summary>
   ''' Creates a new resource at the given index and builds the configuration data handler, which
   ''' the interface property ConfigurationDataHandler hands out.
   ''' </summary>
   Public Sub New(index As Integer)
      MyBase.New(index)
      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2TrendLogGfxConfigurationAnalyzer)(Me)
   End Sub

   ''' <summary>
   ''' Deserialization constructor. It must rebuild the handler because m_ConfigurationDataHandler
   ''' is NonSerialized; without this line ConfigurationDataHandler would return Nothing after
   ''' loading.
   ''' </summary>
   Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2TrendLogGfxConfigurationAnalyzer)(Me)
   End Sub

#Region "Resource Base Data"

   ''' <summary>
   ''' The override only adds IdentityKeyRelatedProperty(True), so the object name takes part in the
   ''' identity key. The value itself is the base property.
   ''' </summary>
   <IdentityKeyRelatedProperty(True)>
   Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
      Get
         Return MyBase.ObjectName
      End Get
   End Property

   ''' <summary>
   ''' Reports the base BacnetIPObjectResource type name rather than this class's name. Key
   ''' validation and sibling lookup therefore group this resource with others that report the same
   ''' family, such as the VAV resource.
   ''' </summary>
   Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
      Get
         Return GetType(BacnetIPObjectResource).Name
      End Get
   End Property

   ''' <summary>
   ''' Passes the resource's component format parameters through unchanged. No resource-specific
   ''' keys are added here.
   ''' </summary>
   Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
      Get
         Return Me.GetComponentFormatParameters()
      End Get
   End Property

   Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
      Get
         Return Me.GetResourceConfigurationId()
      End Get
   End Property

   ''' <summary>
   ''' The override exists only to attach NumericPrecision(0). The value comes straight from the
   ''' base property.
   ''' </summary>
   <NumericPrecision(0)>
   Public Overrides ReadOnly Property CovResubscriptionInterval As PropertyWithUnits(Of Single)
      Get
         Return MyBase.CovResubscriptionInterval
      End Get
   End Property

   ''' <summary>
   ''' Hidden from property browsing by Browsable(False). The value is unchanged from the base.
   ''' </summary>
   <Browsable(False)>
   Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
      Get
         Return MyBase.Tags
      End Get
   End Property

#End Region

#Region "Configuration Data Management"

   Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
      Get
         Return m_ConfigurationDataHandler
      End Get
   End Property

   ''' <summary>
   ''' Not serialized. Each constructor recreates it, so it must never be assigned only in one of
   ''' them.
   ''' </summary>
   <NonSerialized()>
   Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

#End Region
#Region "IIdentityKeyProvider"

   Private Function keyIdentityKeyProvider_GetKey() As String Implements IIdentityKeyProvider.GetKey
      Return Me.GetResourceIdentityKey
   End Function

#End Region
#Region "IIdentityKeyDriven"

   Private Sub keyIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
      Me.ValidateResourceIdentityKey()
   End Sub

   Private Function keyIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
      Return Me.GetResourceIdentityKeySiblings()
   End Function

#End Region
#Region "IObjectPropertyContainerIdentityKeyDriven"

   Private Function keyPropertyContainer_GetKeyRelatedProperties() As System.Collections.Generic.List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
      Return Me.GetResourceIdentityKeyRelatedProperties()
   End Function

#End Region
#Region "DeviceObject Synchronization"

   ''' <summary>
   ''' Returns an empty list when CreateDeviceConfigurationWriteRequest yields Nothing, otherwise a
   ''' list of one. The read and delete providers below follow the same zero-or-one rule.
   ''' </summary>
   Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
      Dim requests As New List(Of IP2ConfigurationRequest)
      Dim req As IP2ConfigurationRequest

      req = Me.CreateDeviceConfigurationWriteRequest()
      If Not req Is Nothing Then
         requests.Add(req)
      End If

      Return requests
   End Function

   Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
      Dim requests As New List(Of IP2ConfigurationRequest)
      Dim req As IP2ConfigurationRequest

      req = Me.CreateDeviceConfigurationReadRequest()
      If Not req Is Nothing Then
         requests.Add(req)
      End If

      Return requests
   End Function

   Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
      Dim requests As New List(Of IP2ConfigurationRequest)
      Dim req As IP2ConfigurationRequest

      req = Me.CreateDeviceConfigurationDeleteRequest()
      If Not req Is Nothing Then
         requests.Add(req)
      End If

      Return requests
   End Function

   ''' <summary>
   ''' Requires an online device and throws InvalidOperationException when DevicePlatform is Nothing
   ''' or offline. It returns an empty list when the device exposes no RestGfxService or when no
   ''' history name is found for the display index.
   ''' </summary>
   Public Overrides Function GetTrendLogRecords() As System.Collections.Generic.List(Of ITrendLogRecord)
      Dim records As New List(Of ITrendLogRecord)
      Dim req As RestGfxService
      Dim name As String

      If DevicePlatform Is Nothing OrElse Not DevicePlatform.DeviceIsOnline Then Throw New InvalidOperationException("Device is offline.")

      req = Me.DevicePlatform.Device.GetService(Of RestGfxService)

      If Not req Is Nothing Then
         name = req.GetTrendLogHistoryName(Me.GetIndexToDisplay)
         If Not String.IsNullOrEmpty(name) Then
            ' Requests the widest possible window, Date.MinValue to Date.MaxValue, capped at
            ' Integer.MaxValue records. OfType keeps only results that implement ITrendLogRecord.
            records.AddRange(req.GetTrendLogRecords(name, Date.MinValue, Date.MaxValue, Integer.MaxValue, True, False).OfType(Of ITrendLogRecord))
         End If
      End If

      Return records
   End Function

   ''' <summary>
   ''' Supplies exactly one runtime object, of type TrendLog, built from the component request named
   ''' "WriteBacnet".
   ''' </summary>
   Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
      Return New IP2RuntimeObjectCollection({Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.TrendLog, "WriteBacnet")})
   End Function

#End Region

End Class

End Namespace
