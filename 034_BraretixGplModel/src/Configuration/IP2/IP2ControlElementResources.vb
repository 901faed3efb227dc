' Defines the IP2-platform versions of four BACnet object resources: remote device, notification
' class, analog value and binary value. The remote device class only forwards its two constructors
' to its base. The other three share one pattern. Each builds a per-instance configuration data
' handler, typed with its own change-detection analyzer, in both constructors. Identity-key,
' request and URI members all hand off to shared helper methods and pass the instance itself.
' Synchronization code gets write, read and delete requests as lists of zero or one item, and
' runtime objects as a one-item collection keyed to the "WriteBacnet" request.
#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Network.Data
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

#End Region ' Imports

Namespace Configuration.IP2

#Region "BACnet IP2 resources"

#Region "Remote device Resource"

   ''' <summary>
   ''' Represents a BACnet remote device resource for IP2-based platforms within the GPL
   ''' </summary>
   <Serializable, PlatformInheritedSurrogate, PlatformResource(GetType(IP2Platform))>
   Public Class IP2BacnetRemoteDeviceResource
      Inherits BacnetIPRemoteDeviceResource

      ''' <summary>
      ''' VB does not inherit constructors, so this one exists only to pass the index through; the
      ''' class adds no state of its own.
      ''' </summary>
      Public Sub New(index As Integer)
         MyBase.New(index)
      End Sub

      ''' <summary>
      ''' Mirrors the base serialization constructor so this derived type can be rebuilt from
      ''' SerializationInfo; no extra fields are read here.
      ''' </summary>
      Protected Sub New(info As SerializationInfo, context As StreamingContext)
         MyBase.New(info, context)
      End Sub

   End Class ' IP2BacnetRemoteDeviceResource

#End Region ' Remote device Resource

#Region "Notification class Resource"

   ''' <summary>
   ''' Represents a BACnet notification class object resource for IP2-based platforms within the GPL
   ''' </summary>
   <Serializable, PlatformInheritedSurrogate, ResourceBlockInfo(GetType(IP2BacnetNotificationClass)),
    PlatformResource(GetType(IP2Platform)), IP2DevicePackageRequirement("com.braretix.dcaf.bacnet"),
    ObjectJsonWriter(GetType(IP2NotificationClassResourceGfxJsonWriter)),
    ObjectJsonReader(GetType(IP2NotificationClassResourceGfxJsonReader))>
   Public Class IP2BacnetNotificationClassResource
      Inherits BacnetIPNotificationClassResource
      Implements IIP2Resource
      Implements IIP2RuntimeObjectsProvider
      Implements IObjectPropertyContainerIdentityKeyDriven

      Implements IIdentityKeyDriven
      Implements IIdentityKeyProvider


#Region "Properties"

      ''' <summary>
      ''' Resource name (property)
      ''' </summary>
      <IdentityKeyRelatedProperty(True)>
      Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
         Get
            ' Overridden only to carry the IdentityKeyRelatedProperty attribute; the returned
            ' property object is the base one, unchanged.
            Return MyBase.ObjectName
         End Get
      End Property

      ''' <summary>
      ''' Gets the identity family of this resource.
      ''' </summary>
      Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
         Get
            ' Returns the base BacnetIPObjectResource type name rather than this class's name. The
            ' notification class, analog value and binary value resources here therefore all
            ' report the same family string.
            Return GetType(BacnetIPObjectResource).Name
         End Get
      End Property

      ''' <summary>
      ''' Gets a set of format parameters that are used to create the device template from this notification class resource.
      ''' </summary>
      Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
         Get
            ' Private, so it can be reached only through the IComponentFormatParameterProvider
            ' interface; the dictionary is built by the shared GetComponentFormatParameters helper
            ' from this instance.
            Return Me.GetComponentFormatParameters()
         End Get
      End Property

#End Region ' Properties

      Public Sub New(index As Integer)
         MyBase.New(index)
         ' The handler is typed with the notification-class analyzer and given this instance, so
         ' each resource owns its own handler.
         Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2NotificationClassGfxConfigurationAnalyzer)(Me)
      End Sub

      Protected Sub New(info As SerializationInfo, context As StreamingContext)
         MyBase.New(info, context)
         ' m_ConfigurationDataHandler is NonSerialized and is not restored by the formatter. This
         ' constructor must rebuild it, or ConfigurationDataHandler would return Nothing after
         ' deserialization.
         Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2NotificationClassGfxConfigurationAnalyzer)(Me)
      End Sub


#Region "IIdentityKeyProvider"

      Function GetKey() As String Implements IIdentityKeyProvider.GetKey
         ' No access modifier is given, so VB makes this member Public; the key text comes from
         ' the shared GetResourceIdentityKey helper applied to this instance.
         Return Me.GetResourceIdentityKey()
      End Function

#End Region ' IIdentityKeyProvider

#Region "IObjectPropertyContainerIdentityKeyDriven"

      ''' <summary>
      ''' Private and reachable only through the interface. Key validation, siblings and key-related
      ''' properties all go through the matching shared resource-identity helpers, so the three
      ''' classes behave alike.
      ''' </summary>
      Private Overloads Sub ValidateKey() Implements IObjectPropertyContainerIdentityKeyDriven.ValidateKey
         Me.ValidateResourceIdentityKey()
      End Sub

      Private Overloads Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeySiblings
         Return Me.GetResourceIdentityKeySiblings()
      End Function

      Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
         Return Me.GetResourceIdentityKeyRelatedProperties()
      End Function

#End Region ' IObjectPropertyContainerIdentityKeyDriven

#Region "IIP2Resource"

      ''' <summary>
      ''' Excluded from serialization because the handler holds a reference back to this resource;
      ''' both constructors assign it.
      ''' </summary>
      <NonSerialized>
      Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

      Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
         Get
            Return Me.m_ConfigurationDataHandler
         End Get
      End Property

      ''' <summary>
      ''' Explicit private implementation of IGfxConfigurableObject.Id; the id is produced by
      ''' GetResourceConfigurationId from this instance.
      ''' </summary>
      Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
         Get
            Return Me.GetResourceConfigurationId()
         End Get
      End Property

      ''' <summary>
      ''' Overridden only to add Browsable(False), which hides Tags from designer property grids;
      ''' the value is still the base property.
      ''' </summary>
      <Browsable(False)>
      Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
         Get
            Return MyBase.Tags
         End Get
      End Property

      ''' <summary>
      ''' Always returns a new list, never Nothing. The list holds one request, or none when
      ''' CreateDeviceConfigurationWriteRequest returns Nothing.
      ''' </summary>
      Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
         Dim requests As New List(Of IP2ConfigurationRequest)

         ' We need to issue the commands to write to the device here.
         Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationWriteRequest()
         ' A Nothing request is skipped, so callers can iterate the result without null checks.
         If (request IsNot Nothing) Then
            requests.Add(request)
         End If

         Return requests
      End Function

      ''' <summary>
      ''' Same shape as ProvideWriteRequests: an empty list when no read request can be created,
      ''' otherwise one request.
      ''' </summary>
      Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
         Dim requests As New List(Of IP2ConfigurationRequest)

         Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationReadRequest()
         If (request IsNot Nothing) Then
            requests.Add(request)
         End If

         Return requests
      End Function

      ''' <summary>
      ''' Returns zero or one delete request, built by the same helper family as the write and read
      ''' requests.
      ''' </summary>
      Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
         Dim requests As New List(Of IP2ConfigurationRequest)

         Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
         If (request IsNot Nothing) Then
            requests.Add(request)
         End If

         Return requests
      End Function

      Public Overrides Function GetTrendLogRecords() As List(Of Platforms.IP.ITrendLogRecord)
         ' DirectCast passes Nothing through unchanged but throws InvalidCastException if
         ' GetTrendLogResource returns an object that is not a BacnetIPObjectResource.
         Dim resource As BacnetIPObjectResource = DirectCast(Me.GetTrendLogResource(), BacnetIPObjectResource)
         ' When there is no trend-log resource, or its GetTrendLogRecords returns Nothing, the If
         ' operator falls back to a fresh empty list. Callers always get a list.
         Return If(resource?.GetTrendLogRecords(), New List(Of Platforms.IP.ITrendLogRecord))
      End Function

#End Region ' IIP2Resource

#Region "IIP2RuntimeObjectsProvider"

      ''' <summary>
      ''' Private, reachable only through IIP2RuntimeObjectsProvider; each call builds a new
      ''' collection holding exactly one runtime object.
      ''' </summary>
      Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
         ' The runtime object is typed NotificationClass and tied to the request name
         ' "WriteBacnet".
         Dim pluginObject As IP2RuntimeObject = Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.NotificationClass, "WriteBacnet")
         Dim objects As New IP2RuntimeObjectCollection(New IP2RuntimeObject() {pluginObject})

         Return objects
      End Function

#End Region ' IIP2RuntimeObjectsProvider

   End Class ' IP2BacnetNotificationClassResource

#End Region ' Notification class Resource

#Region "BACnet Analog Value Resource"

   ''' <summary>
   ''' Represents a BACnet analog value object resource for IP2-based platforms within the GPL
   ''' </summary>
   <Serializable, PlatformInheritedSurrogate, ResourceBlockInfo(GetType(IP2BacnetAnalogValue)),
    PlatformResource(GetType(IP2Platform)), IP2DevicePackageRequirement("com.braretix.dcaf.bacnet"),
    ObjectJsonWriter(GetType(IP2AnalogValueResourceGfxJsonWriter)),
    ObjectJsonReader(GetType(IP2AnalogValueResourceGfxJsonReader))>
   Public Class IP2BacnetAnalogValueResource
      Inherits BacnetIPAnalogValueResource
      Implements IIP2Resource
      Implements ICustomTrendLogIdProvider
      Implements IIP2RuntimeObjectsProvider
      Implements IObjectPropertyContainerIdentityKeyDriven

      Implements IIdentityKeyDriven
      Implements IIdentityKeyProvider

      Implements IIP2BindingUriProvider
      Implements IIP2FavoriteUriProvider


#Region "Properties"

      ''' <summary>
      ''' Resource name (property)
      ''' </summary>
      <IdentityKeyRelatedProperty(True)>
      Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
         Get
            ' Re-declared only to attach IdentityKeyRelatedProperty(True); the getter returns the
            ' base property.
            Return MyBase.ObjectName
         End Get
      End Property

      ''' <summary>
      ''' Overridden only to set ValueRepresentation.Normal on the COV period; the property object
      ''' itself comes from the base class.
      ''' </summary>
      <ValueRepresentationAttribute(ValueRepresentation.Normal)>
      Public Overrides ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
         Get
            Return MyBase.CovPeriod
         End Get
      End Property

      ''' <summary>
      ''' Same attribute-only override as CovPeriod, applied to the COV minimum send time.
      ''' </summary>
      <ValueRepresentationAttribute(ValueRepresentation.Normal)>
      Public Overrides ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
         Get
            Return MyBase.CovMinSendTime
         End Get
      End Property

      ''' <summary>
      ''' Gets the identity family of this resource.
      ''' </summary>
      Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
         Get
            ' Uses the BacnetIPObjectResource type name, the same family string as the
            ' notification class and binary value resources, not this type's own name.
            Return GetType(BacnetIPObjectResource).Name
         End Get
      End Property

      ''' <summary>
      ''' Gets a set of format parameters that are used to create the device template from this analog value resource.
      ''' </summary>
      Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
         Get
            ' Explicit private interface implementation; format parameters come from
            ' GetComponentFormatParameters applied to this analog value resource.
            Return Me.GetComponentFormatParameters()
         End Get
      End Property

#End Region ' Properties

      Public Sub New(index As Integer)
         MyBase.New(index)
         ' Handler typed with the analog-value analyzer; swapping the type argument changes which
         ' change-detection analyzer this resource uses.
         Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2AnalogValueGfxConfigurationAnalyzer)(Me)
      End Sub

      Protected Sub New(info As SerializationInfo, context As StreamingContext)
         MyBase.New(info, context)
         ' Required because m_ConfigurationDataHandler is NonSerialized. Without this line a
         ' deserialized analog value would have no handler.
         Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2AnalogValueGfxConfigurationAnalyzer)(Me)
      End Sub


#Region "IIdentityKeyProvider"

      Function GetKey() As String Implements IIdentityKeyProvider.GetKey
         ' Implicitly Public; delegates to GetResourceIdentityKey with this instance.
         Return Me.GetResourceIdentityKey()
      End Function

#End Region ' IIdentityKeyProvider

#Region "IObjectPropertyContainerIdentityKeyDriven"

      ''' <summary>
      ''' Private interface-only members; validation, sibling lookup and key-related property lookup
      ''' all go through the shared resource-identity helpers.
      ''' </summary>
      Private Overloads Sub ValidateKey() Implements IObjectPropertyContainerIdentityKeyDriven.ValidateKey
         Me.ValidateResourceIdentityKey()
      End Sub

      Private Overloads Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeySiblings
         Return Me.GetResourceIdentityKeySiblings()
      End Function

      Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
         Return Me.GetResourceIdentityKeyRelatedProperties()
      End Function

#End Region ' IObjectPropertyContainerIdentityKeyDriven

#Region "IIP2Resource"

      ''' <summary>
      ''' Not serialized and rebuilt by both constructors; exposed read-only through
      ''' ConfigurationDataHandler.
      ''' </summary>
      <NonSerialized>
      Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

      Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
         Get
            Return Me.m_ConfigurationDataHandler
         End Get
      End Property

      ''' <summary>
      ''' Explicit private IGfxConfigurableObject.Id implementation built by
      ''' GetResourceConfigurationId.
      ''' </summary>
      Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
         Get
            Return Me.GetResourceConfigurationId()
         End Get
      End Property

      ''' <summary>
      ''' Browsable(False) hides Tags in property grids without changing the stored value.
      ''' </summary>
      <Browsable(False)>
      Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
         Get
            Return MyBase.Tags
         End Get
      End Property

#End Region ' IIP2Resource

#Region "ICustomTrendLogIdProvider"

      ''' <summary>
      ''' Returns a fixed offset of 300000 for analog value trend logs, distinct from the binary
      ''' value resource's 400000.
      ''' </summary>
      Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
         Return 300000
      End Function

      ''' <summary>
      ''' Same lookup as the notification class: casts the trend-log resource and falls back to an
      ''' empty list when there is none or it returns Nothing.
      ''' </summary>
      Public Overrides Function GetTrendLogRecords() As List(Of Platforms.IP.ITrendLogRecord)
         Dim resource As BacnetIPObjectResource = DirectCast(Me.GetTrendLogResource(), BacnetIPObjectResource)
         Return If(resource?.GetTrendLogRecords(), New List(Of Platforms.IP.ITrendLogRecord))
      End Function

#End Region ' ICustomTrendLogIdProvider

#Region "IIP2Resource"

      ''' <summary>
      ''' Wraps the single write request, if one is created, in a new list, so the result is empty
      ''' rather than Nothing.
      ''' </summary>
      Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
         Dim requests As New List(Of IP2ConfigurationRequest)

         ' We need to issue the commands to write to the device here.
         Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationWriteRequest()
         If (request IsNot Nothing) Then
            requests.Add(request)
         End If

         Return requests
      End Function

      ''' <summary>
      ''' Zero or one read request; a Nothing result from CreateDeviceConfigurationReadRequest gives
      ''' an empty list.
      ''' </summary>
      Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
         Dim requests As New List(Of IP2ConfigurationRequest)

         Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationReadRequest()
         If (request IsNot Nothing) Then
            requests.Add(request)
         End If

         Return requests
      End Function

      ''' <summary>
      ''' Zero or one delete request, same null handling as the write and read providers.
      ''' </summary>
      Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
         Dim requests As New List(Of IP2ConfigurationRequest)

         Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
         If (request IsNot Nothing) Then
            requests.Add(request)
         End If

         Return requests
      End Function

#End Region ' IIP2Resource

#Region "IIP2RuntimeObjectsProvider"

      ''' <summary>
      ''' Private and interface-only; each call returns a new one-item collection.
      ''' </summary>
      Private Function IIP2RuntimeObjectsProvider_ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects

         ' The AnalogValue runtime object uses the "WriteBacnet" request name, the same name given
         ' to the binding and favorite URIs below.
         Dim pluginObject As IP2RuntimeObject = Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.AnalogValue, "WriteBacnet")
         Dim objects As New IP2RuntimeObjectCollection(New IP2RuntimeObject() {pluginObject})

         Return objects
      End Function

#End Region ' IIP2RuntimeObjectsProvider

#Region "IIP2BindingUriProvider"

      ''' <summary>
      ''' The binding URI is the absolute URI of the "WriteBacnet" component request, so it matches
      ''' the runtime object created above.
      ''' </summary>
      Private Function IIP2BindingUriProvider_GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
         Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
      End Function

#End Region ' IIP2BindingUriProvider

#Region "IIP2FavoriteUriProvider"

      ''' <summary>
      ''' Returns the same URI as the binding provider; if the request name changes in one place,
      ''' the runtime object, binding and favorite strings here must all change together to stay
      ''' aligned.
      ''' </summary>
      Private Function IIP2FavoriteUriProvider_GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
         Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
      End Function

#End Region ' IIP2FavoriteUriProvider

      ''' <summary>
      ''' Private Shared factory that returns a new IP2AnalogValueImportHandler bound to the given
      ''' project on every call.
      ''' </summary>
      Private Shared Function ProvideImportHandler(project As Project) As ImportHandler
         Return New Import.IP2.IP2AnalogValueImportHandler(project)
      End Function

   End Class ' IP2BacnetAnalogValueResource

#End Region ' BACnet Analog Value Resource

#Region "BACnet Binary Value Resource"

   ''' <summary>
   ''' Represents a BACnet binary value object resource for IP2-based platforms within the GPL
   ''' </summary>
   <Serializable, PlatformInheritedSurrogate, ResourceBlockInfo(GetType(IP2BacnetBinaryValue)),
    PlatformResource(GetType(IP2Platform)), IP2DevicePackageRequirement("com.braretix.dcaf.bacnet"),
    ObjectJsonWriter(GetType(IP2BinaryValueResourceGfxJsonWriter)),
    ObjectJsonReader(GetType(IP2BinaryValueResourceGfxJsonReader))>
   Public Class IP2BacnetBinaryValueResource
      Inherits BacnetIPBinaryValueResource
      Implements IIP2Resource
      Implements ICustomTrendLogIdProvider
      Implements IIP2RuntimeObjectsProvider
      Implements IObjectPropertyContainerIdentityKeyDriven

      Implements IIdentityKeyDriven
      Implements IIdentityKeyProvider

      Implements IIP2BindingUriProvider
      Implements IIP2FavoriteUriProvider

#Region "Properties"

      ''' <summary>
      ''' Resource name (property)
      ''' </summary>
      <IdentityKeyRelatedProperty(True)>
      Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
         Get
            ' Attribute-only override marking the name as identity-key related; the value is the
            ' base property.
            Return MyBase.ObjectName
         End Get
      End Property

      ''' <summary>
      ''' Attribute-only override giving the COV period ValueRepresentation.Normal.
      ''' </summary>
      <ValueRepresentationAttribute(ValueRepresentation.Normal)>
      Public Overrides ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
         Get
            Return MyBase.CovPeriod
         End Get
      End Property

      ''' <summary>
      ''' Attribute-only override giving the COV minimum send time ValueRepresentation.Normal.
      ''' </summary>
      <ValueRepresentationAttribute(ValueRepresentation.Normal)>
      Public Overrides ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
         Get
            Return MyBase.CovMinSendTime
         End Get
      End Property

      ''' <summary>
      ''' Attribute-only override giving the minimum on time ValueRepresentation.Normal.
      ''' </summary>
      <ValueRepresentationAttribute(ValueRepresentation.Normal)>
      Public Overrides ReadOnly Property MinimumOnTime As PropertyWithUnits(Of Integer)
         Get
            Return MyBase.MinimumOnTime
         End Get
      End Property

      ''' <summary>
      ''' Attribute-only override giving the minimum off time ValueRepresentation.Normal.
      ''' </summary>
      <ValueRepresentationAttribute(ValueRepresentation.Normal)>
      Public Overrides ReadOnly Property MinimumOffTime As PropertyWithUnits(Of Integer)
         Get
            Return MyBase.MinimumOffTime
         End Get
      End Property


      ''' <summary>
      ''' Gets the identity family of this resource.
      ''' </summary>
      Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
         Get
            ' Returns the shared BacnetIPObjectResource family name, identical to the analog value
            ' and notification class resources.
            Return GetType(BacnetIPObjectResource).Name
         End Get
      End Property

      ''' <summary>
      ''' Gets a set of format parameters that are used to create the device template from this binary value resource.
      ''' </summary>
      Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
         Get
            ' Private interface implementation; parameters come from GetComponentFormatParameters
            ' for this binary value resource.
            Return Me.GetComponentFormatParameters()
         End Get
      End Property

#End Region ' Properties

      Public Sub New(index As Integer)
         MyBase.New(index)
         ' Handler typed with the binary-value analyzer and bound to this instance.
         Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2BinaryValueGfxConfigurationAnalyzer)(Me)
      End Sub

      Protected Sub New(info As SerializationInfo, context As StreamingContext)
         MyBase.New(info, context)
         ' Rebuilds the NonSerialized handler after deserialization, exactly as the index
         ' constructor does.
         Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2BinaryValueGfxConfigurationAnalyzer)(Me)
      End Sub


#Region "IIdentityKeyProvider"

      ''' <summary>
      ''' Implicitly Public; identity key text comes from GetResourceIdentityKey for this instance.
      ''' </summary>
      Function GetKey() As String Implements IIdentityKeyProvider.GetKey
         Return Me.GetResourceIdentityKey()
      End Function

#End Region ' IIdentityKeyProvider

#Region "IObjectPropertyContainerIdentityKeyDriven"

      ''' <summary>
      ''' Interface-only identity members forwarding to the shared resource-identity helpers.
      ''' </summary>
      Private Overloads Sub ValidateKey() Implements IObjectPropertyContainerIdentityKeyDriven.ValidateKey
         Me.ValidateResourceIdentityKey()
      End Sub

      Private Overloads Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeySiblings
         Return Me.GetResourceIdentityKeySiblings()
      End Function

      Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
         Return Me.GetResourceIdentityKeyRelatedProperties()
      End Function

#End Region ' IObjectPropertyContainerIdentityKeyDriven

#Region "IIP2Resource"

      ''' <summary>
      ''' Not serialized; both constructors assign it before ConfigurationDataHandler is read.
      ''' </summary>
      <NonSerialized>
      Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

      Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
         Get
            Return Me.m_ConfigurationDataHandler
         End Get
      End Property

      Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
         Get
            Return Me.GetResourceConfigurationId()
         End Get
      End Property

      <Browsable(False)>
      Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
         Get
            Return MyBase.Tags
         End Get
      End Property

#End Region ' IIP2Resource

#Region "ICustomTrendLogIdProvider"

      ''' <summary>
      ''' Fixed trend-log offset of 400000 for binary values, compared with 300000 for analog
      ''' values.
      ''' </summary>
      Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
         Return 400000
      End Function

      ''' <summary>
      ''' A missing trend-log resource, or a Nothing record list, yields a new empty list; a
      ''' resource of another type makes DirectCast throw.
      ''' </summary>
      Public Overrides Function GetTrendLogRecords() As List(Of Platforms.IP.ITrendLogRecord)
         Dim resource As BacnetIPObjectResource = DirectCast(Me.GetTrendLogResource(), BacnetIPObjectResource)
         Return If(resource?.GetTrendLogRecords(), New List(Of Platforms.IP.ITrendLogRecord))
      End Function

#End Region ' ICustomTrendLogIdProvider

#Region "IIP2Resource"

      ''' <summary>
      ''' Returns a new list with the write request, or an empty list when none is created.
      ''' </summary>
      Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
         Dim requests As New List(Of IP2ConfigurationRequest)

         ' We need to issue the commands to write to the device here.
         Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationWriteRequest()
         If (request IsNot Nothing) Then
            requests.Add(request)
         End If

         Return requests
      End Function

      ''' <summary>
      ''' Returns zero or one read request in a new list.
      ''' </summary>
      Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
         Dim requests As New List(Of IP2ConfigurationRequest)

         Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationReadRequest()
         If (request IsNot Nothing) Then
            requests.Add(request)
         End If

         Return requests
      End Function

      ''' <summary>
      ''' Returns zero or one delete request in a new list.
      ''' </summary>
      Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
         Dim requests As New List(Of IP2ConfigurationRequest)

         Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
         If (request IsNot Nothing) Then
            requests.Add(request)
         End If

         Return requests
      End Function

#End Region ' IIP2Resource

#Region "IIP2RuntimeObjectsProvider"

      ''' <summary>
      ''' Private, interface-only; builds a one-item runtime object collection on each call.
      ''' </summary>
      Private Function IIP2RuntimeObjectsProvider_ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects

         ' BinaryValue runtime object tied to "WriteBacnet", the same request name the binding and
         ' favorite URIs use.
         Dim pluginObject As IP2RuntimeObject = Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.BinaryValue, "WriteBacnet")
         Dim objects As New IP2RuntimeObjectCollection(New IP2RuntimeObject() {pluginObject})

         Return objects
      End Function

#End Region ' IIP2RuntimeObjectsProvider

#Region "IIP2BindingUriProvider"

      ''' <summary>
      ''' The binding URI points at the "WriteBacnet" component request.
      ''' </summary>
      Private Function IIP2BindingUriProvider_GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
         Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
      End Function

#End Region ' IIP2BindingUriProvider

#Region "IIP2FavoriteUriProvider"

      ''' <summary>
      ''' Same value as the binding URI; both resolve the "WriteBacnet" request for this instance.
      ''' </summary>
      Private Function IIP2FavoriteUriProvider_GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
         Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
      End Function

#End Region ' IIP2FavoriteUriProvider

   End Class ' IP2BacnetBinaryValueResource

#End Region ' BACnet Binary Value Resource

#End Region ' BACnet IP2 resources

End Namespace
