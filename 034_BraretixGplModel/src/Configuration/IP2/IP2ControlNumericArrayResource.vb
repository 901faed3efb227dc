' Models a numeric control array on the IP2 platform as a configurable resource with a name, a
' description, a size from 1 to 50 (default 10) and a persist flag. Configuration data is read,
' written and assigned by casting DevicePlatform, or the platform passed in, to IP2Platform and
' handing the call to it. Each save pushes its values out to resource-driven users. The
' identity-key members forward to resource identity helpers and use the runtime type name as the
' family. The device request lists and the single runtime object are all built from the shared
' request-creation helpers.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection

Namespace Configuration.IP2


  ''' <summary>
  ''' The default mode flags are combined with Or, so a new instance starts read-only, allows
  ''' several instances, is marked advanced, shows its usage and is not treated as an application
  ''' resource.
  ''' </summary>
  <Serializable, PlatformResource(GetType(IP2Platform))>
  <IP2DevicePackageRequirement("com.braretix.dcaf", "2.7")>
  <Description("Control Array")>
  <IncludeInStatistics(True)>
  <DefaultResourceMode(ResourceMode.ReadOnly Or ResourceMode.AllowsMultipleInstances Or ResourceMode.Advanced Or ResourceMode.DisplayUsage Or ResourceMode.IsNotApplicationResource)>
  <ResourceConfigurationInfo("ControlNumericArray")>
  <ResourceBlockInfo(GetType(IP2ControlNumericArray))>
  <ObjectJsonWriter(GetType(IP2ControlNumericArrayResourceGfxJsonWriter))>
  <ObjectJsonReader(GetType(IP2ControlNumericArrayResourceGfxJsonReader))>
  Public Class IP2ControlNumericArrayResource
    Inherits AdvancedConfigurableResource
    Implements IIP2Resource, IObjectPropertyContainerIdentityKeyDriven, IIP2RuntimeObjectsProvider, IIdentityKeyAware

#Region " Private members "

    ''' <summary>
    ''' Because the flag is NonSerialized, it comes back False after deserialization. In this class
    ''' it is read and written only through the ManualChange property.
    ''' </summary>
    <NonSerialized>
    Private m_ManualChange As Boolean

    ''' <summary>
    ''' The handler is not serialized, so both constructors must build it again. Without that, a
    ''' deserialized instance would return Nothing from ConfigurationDataHandler.
    ''' </summary>
    <NonSerialized>
    Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

#End Region

#Region " driven properties "

    ''' <summary>
    ''' The name is flagged as related to the identity key and is kept out of property serialization
    ''' by SerializableProperty(False).
    ''' </summary>
    <DisplayName("Object name")>
    <Category("General")>
    <SerializableProperty(False)>
    <IdentityKeyRelatedProperty(True)>
    Public Overridable ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
      Get
        ' The DirectCast depends on InitializeProperties having registered "ObjectName" as a
        ' ReflectionMemberProperty(Of String). A different type under that key would throw
        ' InvalidCastException here.
        Return DirectCast(Properties("ObjectName"), ReflectionMemberProperty(Of String))
      End Get
    End Property

    <DisplayName("Description")>
    <Category("General")>
    <SerializableProperty(False)>
    Public ReadOnly Property ObjectDescription As ReflectionMemberProperty(Of String)
      Get
        Return DirectCast(Properties("ObjectDescription"), ReflectionMemberProperty(Of String))
      End Get
    End Property

    ''' <summary>
    ''' The Range attribute limits Size to 1 through 50, and it defaults to 10. Sort resources read
    ''' this value through GetArrayResourceSize.
    ''' </summary>
    <DisplayName("Size")>
    <Category("General")>
    <Range(1, 50, False)>
    <DefaultValue(10)>
    Public ReadOnly Property Size As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("Size"), GenericProperty(Of Integer))
      End Get
    End Property

    <Category("General")>
    Public ReadOnly Property Persist As GenericProperty(Of Boolean)
      Get
        Return DirectCast(Properties("Persist"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' The family comes from the runtime type, so for this class it is
    ''' "IP2ControlNumericArrayResource", and a subclass would get its own family.
    ''' </summary>
    ReadOnly Property IdentityFamily As String Implements IIdentityKeyProvider.IdentityFamily
      Get
        Return Me.GetType().Name
      End Get
    End Property

    Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
      Get
        Return GetComponentFormatParameters()
      End Get
    End Property

    Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
      Get
        Return GetResourceConfigurationId()
      End Get
    End Property

    ''' <summary>
    ''' This always returns True, whatever the property values are, so the resource never reports
    ''' itself as unconfigured.
    ''' </summary>
    Public Overrides ReadOnly Property IsConfigured As Boolean
      Get
        Return True
      End Get
    End Property

    ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
      Get
        Return m_ConfigurationDataHandler
      End Get
    End Property

    Private ReadOnly Property Key As String Implements IIdentityKeyAware.Key
      Get
        Return IObjectPropertyContainerIdentityKeyDriven_GetKey()
      End Get
    End Property

    Protected Property ManualChange As Boolean
      Get
        Return m_ManualChange
      End Get
      Set(value As Boolean)
        m_ManualChange = value
      End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New(index As Integer)
      MyBase.New(index)

      ' The generic argument picks the analyzer type the handler uses for this resource's
      ' configuration data.
      Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2ControlNumericArrayGfxConfigurationAnalyzer)(Me)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)

      ' The deserialization path has to repeat the handler setup, because the NonSerialized field
      ' is not restored from the SerializationInfo.
      Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2ControlNumericArrayGfxConfigurationAnalyzer)(Me)
    End Sub

#End Region

#Region " Methods "

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' The string keys added here must match the keys the property getters look up, or those
      ' getters fail at their casts.
      Me.Properties.Add(New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
      Me.Properties.Add(New ReflectionMemberProperty(Of String)(Me, "ObjectDescription", "Description"))

      Me.Properties.Add(New GenericProperty(Of Integer)(Me, "Size"))

      Me.Properties.Add(New GenericProperty(Of Boolean)(Me, "Persist"))

      ' Resetting the name gives an empty string.
      Me.ObjectName.PropertyResetValue = String.Empty

      ' The save runs only after all four properties exist, so the saved state includes every one
      ' of them.
      Me.Save()
    End Sub

    Protected Overrides Sub InternalSave()
      MyBase.InternalSave()

      ' The base save finishes first, so driven users refresh from values that are already stored.
      UpdateResourceDrivenUsers()
    End Sub


    Public Overrides Function GetConfigurationData() As IResourceConfigurationData
      ' CType throws InvalidCastException if DevicePlatform is not an IP2Platform.
      Return CType(DevicePlatform, IP2Platform).GetResourceConfigurationData(Me)
    End Function

    Protected Overrides Sub WriteConfigurationDataToDevice(platform As Platforms.Platform, data As IResourceConfigurationData)
      CType(platform, IP2Platform).WriteResourceConfigurationDataToDevice(Me, data)

      ' The success notification runs only after the device write returns, so an exception from
      ' the write skips it.
      Me.OnSuccessfulConfigurationWrite(platform)
    End Sub

    Protected Overrides Function GetConfigurationDataFromDevice(platform As Platforms.Platform) As IResourceConfigurationData
      Return CType(DevicePlatform, IP2Platform).GetResourceConfigurationDataFromDevice(Me)
    End Function

    Public Overrides Sub AssignConfigurationData(data As IResourceConfigurationData, saveAfter As Boolean)
      CType(DevicePlatform, IP2Platform).AssignResourceConfigurationData(Me, data, saveAfter)
    End Sub

    Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
      ' Base validation runs before this type's property checks, such as the Size range.
      MyBase.ValidateConfiguration(platform)

      Me.ValidateProperties()
    End Sub

#End Region


#Region " IIdentity interface "
    ''' <summary>
    ''' Each identity-key interface member forwards to the shared resource identity helpers, so this
    ''' class holds no key state of its own.
    ''' </summary>
    Private Function IObjectPropertyContainerIdentityKeyDriven_GetKey() As String Implements IIdentityKeyProvider.GetKey
      Return Me.GetResourceIdentityKey()
    End Function

    Private Sub ValidateKey() Implements IIdentityKeyDriven.ValidateKey
      Me.ValidateResourceIdentityKey()
    End Sub

    Private Function GetKeySiblings() As System.Collections.Generic.List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
      Return Me.GetResourceIdentityKeySiblings()
    End Function

    Private Function IObjectPropertyContainerIdentityKeyDriven_GetKeyRelatedProperties() As System.Collections.Generic.List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
      Return Me.GetResourceIdentityKeyRelatedProperties()
    End Function

    Private Sub SetKey(key As String) Implements IIdentityKeyAware.SetKey
      Me.SetResourceIdentityKey(key)
    End Sub
#End Region


#Region " IIP2Resource interface "
    ''' <summary>
    ''' The list holds either zero or one request. A Nothing from the factory leaves it empty
    ''' instead of adding a null entry.
    ''' </summary>
    Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
      Dim requests As New List(Of IP2ConfigurationRequest)

      Dim writeRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationWriteRequest()
      If writeRequest IsNot Nothing Then
        requests.Add(writeRequest)
      End If

      Return requests
    End Function

    ''' <summary>
    ''' The list follows the same zero-or-one rule as the write list.
    ''' </summary>
    Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
      Dim requests As New List(Of IP2ConfigurationRequest)

      Dim readRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationReadRequest()
      If readRequest IsNot Nothing Then
        requests.Add(readRequest)
      End If

      Return requests
    End Function

    ''' <summary>
    ''' The list follows the same zero-or-one rule as the write list.
    ''' </summary>
    Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
      Dim requests As New List(Of IP2ConfigurationRequest)

      Dim deleteRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
      If deleteRequest IsNot Nothing Then
        requests.Add(deleteRequest)
      End If

      Return requests
    End Function
#End Region

#Region " IP2RuntimeObjectsProvider interface "


    ''' <summary>
    ''' Exactly one NumericArray runtime object is exposed, derived from the "Write" request. Sort
    ''' resources reuse that request name to locate this array's runtime path.
    ''' </summary>
    Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
      Return New IP2RuntimeObjectCollection(New IP2RuntimeObject() {
                                            Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.NumericArray, "Write")
                                           })
    End Function

#End Region

  End Class

End Namespace
