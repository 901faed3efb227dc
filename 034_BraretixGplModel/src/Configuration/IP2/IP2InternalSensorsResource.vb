' Models the internal sensors of an IP2 device, whose model type is held in DefinitionId and
' resolved against the definitions the platform supports. InitializeProperties registers
' DefinitionId, and InternalSetupResource then resolves it, falling back to the first supported
' definition and writing the chosen Id, or -1, back with Save. Changes to DefinitionId pass
' through OnResourcePropertyChanged, which re-resolves the cached definition; m_ManualChange
' guards against handling nested changes. Only write requests are produced, and the read and
' delete lists are always empty. Each sensor of the resolved definition becomes a runtime object
' at the path of its Get<key> request.
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Configuration.IP.IPStateMachine
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Shapes
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Xml
Imports Braretix.Gpl.Model.Configuration.IP2.ItemOverrides
Imports Braretix.Shared.Collections
Imports Microsoft.VisualBasic.CompilerServices
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  <Serializable>
  <PlatformResource(GetType(Platforms.IP2.IP2Platform))>
  <Description("Internal Sensors")>
  <ResourceConfigurationInfo("InternalSensors")>
  <ResourceBlockInfo(GetType(Shapes.Blocks.IP2.IP2InternalSensors))>
  <DefaultResourceMode(ResourceMode.DesignInstallerSummary Or ResourceMode.DesignInstallerDetail Or ResourceMode.SupportTool)>
  <ObjectJsonWriter(GetType(Synchronization.IP2InternalSensorsResourceGfxJsonWriter))>
  <ChangeDetection.ChangeDetectionEligible(False)>
  Public Class IP2InternalSensorsResource
    Inherits IP.IPResource
    Implements IIP2Resource
    Implements IIP2RuntimeObjectsProvider

    ''' <summary>
    ''' This is True while a property change is being handled, so that changes raised from inside
    ''' the handler are not handled again.
    ''' </summary>
    <NonSerialized>
    Private m_ManualChange As Boolean
    <NonSerialized>
    Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler
    ''' <summary>
    ''' This cache of the resolved definition is not serialized; it is set only by
    ''' InitializeSensorDefinition or OnDefinitionIdChanged.
    ''' </summary>
    <NonSerialized>
    Private m_Definition As IIP2InternalSensorDefinitionInfo


    <Browsable(False)>
    Public Overrides ReadOnly Property ObjectDescription As [Shared].Properties.ReflectionMemberProperty(Of String) 
      Get
        Return MyBase.ObjectDescription
      End Get
    End Property

    ''' <summary>
    ''' The choices come from OnQueryDefinitions, and -1 means that no definition is selected.
    ''' </summary>
    <Category("General")>
    <DisplayName("Model type")>
    <CustomEnumProvider("OnQueryDefinitions", False, True)>
    <DefaultValue(-1)>
    Public ReadOnly Property DefinitionId As [Shared].Properties.GenericProperty(Of Integer)
      Get
        ' The name looked up here must match the name registered in InitializeProperties.
        Return Properties.Item("DefinitionId")
      End Get
    End Property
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
    Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
      Get
        Return m_ConfigurationDataHandler
      End Get
    End Property
    ''' <summary>
    ''' This can be Nothing when no supported definition exists or none has been resolved yet.
    ''' </summary>
    Public ReadOnly Property Definition As IIP2InternalSensorDefinitionInfo
      Get
        Return m_Definition
      End Get
    End Property
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)

      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2InternalSensorsGfxConfigurationAnalyzer)(Me)
    End Sub
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)

      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2InternalSensorsGfxConfigurationAnalyzer)(Me)
    End Sub
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      Properties.Add(New [Shared].Properties.GenericProperty(Of Integer)(Me, "DefinitionId"))

      ' Save runs after DefinitionId is registered, so the new property is part of the saved
      ' state.
      Save()
    End Sub
    Protected Overrides Sub InternalSetupResource() 
      MyBase.InternalSetupResource()

      'Make sure a supported model type is configured
      InitializeSensorDefinition()
      
    End Sub
    Private Sub InitializeSensorDefinition()
      ' CType throws InvalidCastException if DevicePlatform is not an IP2Platform.
      Dim supportedDefinitions As IP2InternalSensorDefinitionInfoCollection = IP2InternalSensorsManager.GetSupportedDefintitions(CType(DevicePlatform, IP2Platform))
      Dim definition As IIP2InternalSensorDefinitionInfo = supportedDefinitions.GetDefinitionFromId(DefinitionId.Value)

      ' Count is used as a Boolean, so the fallback applies only to a non-empty list. For example,
      ' with DefinitionId -1 and supported Ids [3, 5], definition 3 is chosen and DefinitionId
      ' becomes 3.
      If definition Is Nothing AndAlso supportedDefinitions.Count Then
        'On the IP2 platform, the internal sensors are fixed on the devices. 
        'If the Id is not initialized at the moment, always initialize it to the first supported definition 
        definition = supportedDefinitions.Item(0)
      End If

      m_Definition = definition

      If m_Definition IsNot Nothing Then
        ' The value is written back and saved only when it actually differs, which avoids a
        ' redundant Save on every setup.
        If DefinitionId.Value <> m_Definition.Id Then
          DefinitionId.Value = m_Definition.Id
          Save()
        End If
      Else
        ' When no definition is supported, DefinitionId is reset to -1 so that it never names a
        ' definition the platform lacks.
        If DefinitionId.Value <> -1 Then
          DefinitionId.Value = -1
          Save()
        End If
      End If

    End Sub
    Protected Overrides Sub InternalSave()
      MyBase.InternalSave()
      ' After the base save, users driven by this resource are refreshed, so they see the new
      ' state on each save.
      UpdateResourceDrivenUsers()
    End Sub
    Private Function OnQueryDefinitions() As List(Of [Shared].Properties.PropertyEnumMember)
      Dim enumMembers As New List(Of [Shared].Properties.PropertyEnumMember)

      Dim definitions As IP2InternalSensorDefinitionInfoCollection = IP2InternalSensorsManager.GetSupportedDefintitions(CType(DevicePlatform, IP2Platform))
      For Each definition As IIP2InternalSensorDefinitionInfo In definitions
        ' Each enum member pairs the definition Id, as the stored value, with its Name, as the
        ' text shown.
        enumMembers.Add(New [Shared].Properties.PropertyEnumMember(definition.Id, definition.Name))
      Next

      Return enumMembers
    End Function

    Private Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
      ' Handling is skipped inside this resource's own handler, during deserialization, and when
      ' the old and new values are equal.
      If m_ManualChange Then Return False
      If InDeserializationProcess Then Return False
      If Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then Return False
      Return True
    End Function
    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
      If ShouldHandleChange(e) Then
        ' The flag is cleared in Finally, so an exception in the handler cannot leave later
        ' changes permanently ignored.
        m_ManualChange = True
        Try
          If e.RootEvent.Property Is DefinitionId Then
            OnDefinitionIdChanged(e)
          End If
        Finally
          m_ManualChange = False
        End Try
      End If

      ' The base handler always runs, whether or not this class handled the change.
      MyBase.OnResourcePropertyChanged(e)
    End Sub
    Private Sub OnDefinitionIdChanged(e As ResourcePropertyChangedEventArgs)
      Dim supportedDefinitions As IP2InternalSensorDefinitionInfoCollection = IP2InternalSensorsManager.GetSupportedDefintitions(CType(DevicePlatform, IP2Platform))
      ' Unlike InitializeSensorDefinition there is no fallback here: an unsupported Id leaves
      ' m_Definition as Nothing and does not reset DefinitionId.
      m_Definition = supportedDefinitions.GetDefinitionFromId(DefinitionId.Value)
    End Sub

    ''' <summary>
    ''' Populate a list of requests used to send a device configuration update to the hardware.
    ''' </summary>
    ''' <returns></returns>
    Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideWriteRequests
      Dim requests As New List(Of IP2ConfigurationRequest)

      Dim request As IP2ConfigurationRequest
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
    Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideReadRequests
      ' Read requests are never produced for internal sensors; the list is always empty.
      Dim requests As New List(Of IP2ConfigurationRequest)

      Return requests
    End Function
    ''' <summary>
    ''' Populate a list of requests used to delete a device configuration.
    ''' </summary>
    ''' <returns></returns>
    Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideDeleteRequests
      ' Delete likewise always returns an empty list.
      Dim requests As New List(Of IP2ConfigurationRequest)

      Return requests
    End Function
    Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
      Dim result As New IP2RuntimeObjectCollection()

      'Add the runtime object for each sensor (use the Get path of each sensor)
      Dim Definition As IIP2InternalSensorDefinitionInfo = Me.Definition
      If Definition IsNot Nothing Then
        For Each sensor In Definition.Sensors
          'Add the runtime object for the sensor
          Dim requestName = String.Format("Get{0}", sensor.Key)
          Dim path As String = Resource.Extensions.IP2ResourceExtensions.GetRuntimeObjectPathFromRequest(Me, requestName)
          Dim id = GetSensorRuntimeObjectIdentifier(sensor)
          Dim runtimeObject As IP2RuntimeObject = Resource.Extensions.IP2ResourceExtensions.CreateRuntimeObject(Me, id, path)
          runtimeObject.Name.Value = sensor.Name
          result.Add(runtimeObject)
        Next
      End If
      Return result
    End Function
    Public Function GetSensorRuntimeObjectIdentifier(sensor As IIP2InternalSensorInfo) As IIP2RuntimeObjectIdentifier
      ' The identifier uses only the sensor Id and no resource index, unlike generic extension
      ' points.
      Return New IP2RuntimeObjectSimpleIdentifier(IP2RuntimeObjectType.InternalSensor, sensor.Id)
    End Function
  End Class
End Namespace
