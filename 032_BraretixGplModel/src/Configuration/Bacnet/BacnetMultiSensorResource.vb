' Models a multi-sensor device resource that owns three child BACnet object resources: sensor
' temperature, illuminance and remote temperature. Each child is linked to this resource by an
' Association relation in which this resource is the source. The three getters create and relate a
' child the first time it is asked for, and InternalSetupResource calls them through
' InitializeObjects so all three exist after setup. GetConfigurationData writes the base binary
' data and then each child's data in a fixed order: temperature, illuminance, remote temperature.
' DeleteDeviceResourceAsync computes child byte offsets from that same order. Changes of index,
' measurement system and user count are passed on to the children.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Files
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Info.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Namespace Configuration.Bacnet
  ''' <summary>
  ''' GetDefaultObjectResourceName reads the Description "Multi Sensor" by reflection and uses it as
  ''' the first word of every default child object name.
  ''' </summary>
  <Serializable(), Description("Multi Sensor"), IncludeInStatistics(True)> _
  <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic), _
  ResourceConfigurationInfo("MultiSensor")> _
  Public Class BacnetMultiSensorResource
    Inherits BacnetResource

#Region " PROPERTIES "
    ''' <summary>
    ''' Each getter casts the entry that InitializeProperties registers under the same key, so a key
    ''' must be renamed in both places together.
    ''' </summary>
    Public ReadOnly Property LuxOffset As ScalarWithUnitsProperty
      Get
        Return CType(Me.Properties("LuxOffset"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property SensorTemperatureOffset As ScalarWithUnitsProperty
      Get
        Return CType(Me.Properties("SensorTemperatureOffset"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property MotionSensitivity As ScalarProperty
      Get
        Return CType(Me.Properties("MotionSensitivity"), ScalarProperty)
      End Get
    End Property
    Public ReadOnly Property SensorTimeout As ScalarWithUnitsProperty
      Get
        Return CType(Me.Properties("SensorTimeout"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property RemoteTemperatureOffset As ScalarWithUnitsProperty
      Get
        Return CType(Me.Properties("RemoteTemperatureOffset"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property RemoteTimeout As ScalarWithUnitsProperty
      Get
        Return CType(Me.Properties("RemoteTimeout"), ScalarWithUnitsProperty)
      End Get
    End Property
    ''' <summary>
    ''' SensorOptions and RemoteOptions are both registered as 8-bit bit fields.
    ''' </summary>
    Public ReadOnly Property SensorOptions As BitFieldProperty
      Get
        Return CType(Me.Properties("SensorOptions"), BitFieldProperty)
      End Get
    End Property
    Public ReadOnly Property RemoteOptions As BitFieldProperty
      Get
        Return CType(Me.Properties("RemoteOptions"), BitFieldProperty)
      End Get
    End Property

#End Region

#Region " CONSTRUCTOR"
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub
    ''' <summary>
    ''' Deserialization constructor used for this Serializable type; it only passes the stream data
    ''' to the base class.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub
#End Region

#Region " OVERRIDES"
    ''' <summary>
    ''' Initializes this resource's properties
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeProperties()

      ' Each property is registered under the exact key its getter reads back. Base units are
      ' given here, such as MILLISECONDS for both timeouts.
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "LuxOffset", ScalarPropertyType.SignedInteger16Bits, EngineeringUnits.LUX))
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "SensorTemperatureOffset", ScalarPropertyType.Real32Bits, EngineeringUnits.NO_UNITS))
      Me.Properties.Add(New ScalarProperty(Me, "MotionSensitivity", ScalarPropertyType.UnsignedInteger8Bits))
      Me.Properties.Add(New BitFieldProperty(Me, "SensorOptions", 8))
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "SensorTimeout", ScalarPropertyType.UnsignedInteger32Bits, EngineeringUnits.MILLISECONDS))
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "RemoteTemperatureOffset", ScalarPropertyType.Real32Bits, EngineeringUnits.NO_UNITS))
      Me.Properties.Add(New BitFieldProperty(Me, "RemoteOptions", 8))
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "RemoteTimeout", ScalarPropertyType.UnsignedInteger32Bits, EngineeringUnits.MILLISECONDS))

      ' The displayed timeout units are changed to SECONDS and MINUTES before the defaults below
      ' are assigned, so 15 and 20 are set while those units are active.
      Me.SensorTimeout.Units = UnitsManager.GetUnit(EngineeringUnits.SECONDS)
      Me.RemoteTimeout.Units = UnitsManager.GetUnit(EngineeringUnits.MINUTES)

      Me.MotionSensitivity.Value = 1.0
      Me.SensorTimeout.Value = 15
      Me.RemoteTimeout.Value = 20

      Me.RemoteTimeout.FreezeUnits = True
      ' Saves the defaults just assigned.
      Me.Save()

    End Sub

    ''' <summary>
    ''' Initializes this resource's associated objects
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeObjects()

      ' The return values are discarded. Each getter is called only for its side effect of
      ' creating and relating its child when none exists yet.
      Me.GetTemperatureObjectResource()
      Me.GetIlluminanceObjectResource()
      Me.GetRemoteTemperatureObjectResource()

    End Sub

    ''' <summary>
    ''' Gets this resource's configuration related data.
    ''' </summary>
    ''' <returns>This resource's configuration related data.</returns>
    ''' <remarks>The connectivity data should include the binary data serialized.</remarks>
    Public Overrides Function GetConfigurationData() As IResourceConfigurationData

      ' Data is appended in the order base, temperature, illuminance, remote temperature.
      ' DeleteDeviceResourceAsync assumes this order when it passes child offsets. The CType to
      ' IBinaryResourceConfigurationData throws InvalidCastException if any part returns another
      ' data type.
      Dim totalBytes As New List(Of Byte)
      totalBytes.AddRange(CType(MyBase.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
      totalBytes.AddRange(CType(GetTemperatureObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
      totalBytes.AddRange(CType(GetIlluminanceObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
      totalBytes.AddRange(CType(GetRemoteTemperatureObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)

      Return New BinaryResourceConfigurationData(totalBytes.ToArray)

    End Function

#End Region

#Region " PUBLIC "

    ''' <summary>
    ''' For Index -1 this returns a new detached instance that is neither related nor registered.
    ''' Otherwise it returns the first related temperature child, creating one on the first call.
    ''' </summary>
    Public Function GetTemperatureObjectResource() As BacnetMultiSensorTemperatureObjectResource

      If (Me.Index = -1) Then
        Return New BacnetMultiSensorTemperatureObjectResource(-1)
      Else

        Dim resource As BacnetMultiSensorTemperatureObjectResource = Nothing
        If (Me.GetRelationsAsSource(GetType(BacnetMultiSensorTemperatureObjectResource)).Count = 0) Then

          Dim displayNameAttribute As DescriptionAttribute = Nothing
          displayNameAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)

          ' Metric projects get DegreesCelsius and any other system gets DegreesFahrenheit. IIf
          ' returns Object, which is why the result is converted with CType.
          Dim objectUnit As EngineeringUnits = CType(IIf(Me.Project.MeasurementSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit), EngineeringUnits)
          ' The child is created inactive under this resource's own index, so parent and child
          ' share an index. UpdateResourceIndexes keeps them in step when it changes.
          resource = CType(Me.ResourceManager.CreateInactiveResource(GetType(BacnetMultiSensorTemperatureObjectResource), Me.Index), BacnetMultiSensorTemperatureObjectResource)
          resource.ObjectName.Value = GetDefaultObjectResourceName(GetType(BacnetMultiSensorTemperatureObjectResource), Index)
          resource.ObjectUnit.Value = CInt(objectUnit)
          ' Index -1 is already handled above, so this is False only for other negative indexes.
          resource.Visible.Value = Me.Index >= 0
          resource.Save()

          ' The relation is added after the save. Later calls then find this child through
          ' GetRelationsAsSource and return it instead of creating a second one.
          Me.ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.Association)
        Else
          resource = CType(Me.GetRelationsAsSource(GetType(BacnetMultiSensorTemperatureObjectResource))(0).ToResource, BacnetMultiSensorTemperatureObjectResource)
        End If

        Return resource

      End If

    End Function

    ''' <summary>
    ''' Same find-or-create pattern as the temperature getter, except that no ObjectUnit is set
    ''' because illuminance has no temperature unit.
    ''' </summary>
    Public Function GetIlluminanceObjectResource() As BacnetMultiSensorIlluminanceObjectResource

      If (Me.Index = -1) Then
        Return New BacnetMultiSensorIlluminanceObjectResource(-1)
      Else

        Dim resource As BacnetMultiSensorIlluminanceObjectResource = Nothing
        If (Me.GetRelationsAsSource(GetType(BacnetMultiSensorIlluminanceObjectResource)).Count = 0) Then

          Dim displayNameAttribute As DescriptionAttribute = Nothing
          displayNameAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)

          resource = CType(Me.ResourceManager.CreateInactiveResource(GetType(BacnetMultiSensorIlluminanceObjectResource), Me.Index), BacnetMultiSensorIlluminanceObjectResource)
          resource.ObjectName.Value = GetDefaultObjectResourceName(GetType(BacnetMultiSensorIlluminanceObjectResource), Index)
          resource.Visible.Value = Me.Index >= 0
          resource.Save()

          Me.ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.Association)
        Else
          resource = CType(Me.GetRelationsAsSource(GetType(BacnetMultiSensorIlluminanceObjectResource))(0).ToResource, BacnetMultiSensorIlluminanceObjectResource)
        End If

        Return resource
      End If

    End Function

    ''' <summary>
    ''' Same find-or-create pattern as the temperature getter, including the Celsius or Fahrenheit
    ''' ObjectUnit chosen from the project's measurement system.
    ''' </summary>
    Public Function GetRemoteTemperatureObjectResource() As BacnetMultiSensorRemoteTemperatureObjectResource

      If (Me.Index = -1) Then
        Return New BacnetMultiSensorRemoteTemperatureObjectResource(-1)
      Else

        Dim resource As BacnetMultiSensorRemoteTemperatureObjectResource = Nothing
        If (Me.GetRelationsAsSource(GetType(BacnetMultiSensorRemoteTemperatureObjectResource)).Count = 0) Then

          Dim displayNameAttribute As DescriptionAttribute = Nothing
          displayNameAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)

          Dim objectUnit As EngineeringUnits = CType(IIf(Me.Project.MeasurementSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit), EngineeringUnits)
          resource = CType(Me.ResourceManager.CreateInactiveResource(GetType(BacnetMultiSensorRemoteTemperatureObjectResource), Me.Index), BacnetMultiSensorRemoteTemperatureObjectResource)
          resource.ObjectName.Value = GetDefaultObjectResourceName(GetType(BacnetMultiSensorRemoteTemperatureObjectResource), Index)
          resource.ObjectUnit.Value = CInt(objectUnit)
          resource.Visible.Value = Me.Index >= 0
          resource.Save()

          Me.ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.Association)
        Else
          resource = CType(Me.GetRelationsAsSource(GetType(BacnetMultiSensorRemoteTemperatureObjectResource))(0).ToResource, BacnetMultiSensorRemoteTemperatureObjectResource)
        End If

        Return resource
      End If

    End Function

    ''' <summary>
    ''' Builds "{Description} {index + 1} {suffix}". For example, the illuminance child at index 2
    ''' gets "Multi Sensor 3 Sensor Lux". Any type other than the three children leaves the suffix
    ''' empty.
    ''' </summary>
    Private Function GetDefaultObjectResourceName(ByVal type As Type, ByVal index As Integer) As String
      Dim displayNameAttribute As DescriptionAttribute = Nothing
      displayNameAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)
      Dim baseNameObject As String = String.Empty
      Select Case True
        Case GetType(BacnetMultiSensorRemoteTemperatureObjectResource) Is type
          baseNameObject = "Remote Temp"
        Case GetType(BacnetMultiSensorIlluminanceObjectResource) Is type
          baseNameObject = "Sensor Lux"
        Case GetType(BacnetMultiSensorTemperatureObjectResource) Is type
          baseNameObject = "Sensor Temp"
      End Select
      Return String.Format("{0} {1} {2}", displayNameAttribute.Description, index + 1, baseNameObject)
    End Function

#End Region

#Region " PROTECTED "

    ''' <summary>
    ''' After a successful configuration write, the device's object list is refreshed so it shows
    ''' the objects this resource creates.
    ''' </summary>
    Protected Overrides Sub OnSuccessfulConfigurationWrite(ByVal platform As Platform)
      Me.RefreshDeviceObjectListUponConfigurationWrite(platform)
    End Sub


    ''' <summary>
    ''' The base setup runs first. Then the offset units are set, and only then are the children
    ''' created through InitializeObjects.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      ' The offsets get delta units (DeltaDegreesCelsius for Metric, otherwise
      ' DeltaDegreesFahrenheit). The children's ObjectUnit uses absolute DegreesCelsius or
      ' DegreesFahrenheit instead.
      Dim units As EngineeringUnits = CType(IIf(Me.Project.MeasurementSystem = MeasurementSystem.Metric, EngineeringUnits.DeltaDegreesCelsius, EngineeringUnits.DeltaDegreesFahrenheit), EngineeringUnits)
      Me.RemoteTemperatureOffset.Units = UnitsManager.GetUnit(units)
      Me.SensorTemperatureOffset.Units = UnitsManager.GetUnit(units)
      InitializeObjects()
    End Sub


    ''' <summary>
    ''' Only the two temperature children get the new ObjectUnit; illuminance is left alone. The
    ''' getters create a missing child before it is updated.
    ''' </summary>
    Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
      MyBase.ChangeMeasurementSystem(newSystem)
      Dim units As EngineeringUnits = CType(IIf(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit), EngineeringUnits)
      Dim temperatureObjectResource As BacnetMultiSensorTemperatureObjectResource = Me.GetTemperatureObjectResource
      temperatureObjectResource.ObjectUnit.Value = CInt(units)
      temperatureObjectResource.ObjectUnit.Save()

      Dim remoteTemperatureObjectResource As BacnetMultiSensorRemoteTemperatureObjectResource = Me.GetRemoteTemperatureObjectResource
      remoteTemperatureObjectResource.ObjectUnit.Value = CInt(units)
      remoteTemperatureObjectResource.ObjectUnit.Save()

      ' Runs after both children are saved, so it sees their new units.
      Me.UpdateResourceDrivenUsers()
    End Sub


    ''' <summary>
    ''' When the first user arrives, all three children are made visible. The device is reconfigured
    ''' asynchronously only when a project and device platform exist and no platform change is in
    ''' progress; otherwise the resource is just saved.
    ''' </summary>
    Protected Overrides Sub OnFirstUserAdded(ByVal user As ResourceUserInfo)
      GetTemperatureObjectResource().Visible.Value = True
      GetIlluminanceObjectResource().Visible.Value = True
      GetRemoteTemperatureObjectResource().Visible.Value = True
      If Me.Project IsNot Nothing AndAlso Me.DevicePlatform IsNot Nothing AndAlso Not Me.Project.ChangingDevicePlatform Then
        Me.ConfigureDeviceAsync(Me.DevicePlatform)
      Else
        Me.Save()
      End If
    End Sub
    ''' <summary>
    ''' This mirrors OnFirstUserAdded: all three children are hidden, then the device is
    ''' reconfigured or the resource is saved under the same condition.
    ''' </summary>
    Protected Overrides Sub OnLastUserRemoved(ByVal user As ResourceUserInfo)
      GetTemperatureObjectResource().Visible.Value = False
      GetIlluminanceObjectResource().Visible.Value = False
      GetRemoteTemperatureObjectResource().Visible.Value = False

      If Me.Project IsNot Nothing AndAlso Me.DevicePlatform IsNot Nothing AndAlso Not Me.Project.ChangingDevicePlatform Then
        Me.ConfigureDeviceAsync(Me.DevicePlatform)
      Else
        Me.Save()
      End If
    End Sub
    ''' <summary>
    ''' The device delete task is built before the base delete, while this object's index and child
    ''' relations can still be read.
    ''' </summary>
    Public Overrides Sub Delete()
      Me.DeleteDeviceResourceAsync(Me.DevicePlatform)
      MyBase.Delete()
    End Sub
    ''' <summary>
    ''' Returns Nothing, and queues nothing, when the platform is Nothing, the index is negative, or
    ''' the resource isn't supported in the device. Otherwise it queues one resource delete task
    ''' that carries the child delete tasks.
    ''' </summary>
    Public Overrides Function DeleteDeviceResourceAsync(ByVal platform As Platform) As DeleteResourceTask
      Dim deleteTask As DeleteResourceTask = Nothing
      If platform IsNot Nothing AndAlso Me.Index >= 0 AndAlso IsResourceSupportedInDevice(Me) Then

        Dim childrenTasks As New List(Of DeleteResourceTask)
        Dim childDeleteTask As DeleteBacnetObjectTask = Nothing
        Dim temperatureObjectResource As BacnetMultiSensorTemperatureObjectResource = GetTemperatureObjectResource()
        Dim illuminanceObjectResource As BacnetMultiSensorIlluminanceObjectResource = GetIlluminanceObjectResource()

        If TryGetDeleteObjectResourceTask(platform, Me, temperatureObjectResource, 0, childDeleteTask) Then
          childrenTasks.Add(childDeleteTask)
        End If
        If TryGetDeleteObjectResourceTask(platform, Me, illuminanceObjectResource, temperatureObjectResource.ConfigurationBinarySize, childDeleteTask) Then
          childrenTasks.Add(childDeleteTask)
        End If
        If TryGetDeleteObjectResourceTask(platform, Me, GetRemoteTemperatureObjectResource(), temperatureObjectResource.ConfigurationBinarySize + illuminanceObjectResource.ConfigurationBinarySize, childDeleteTask) Then
          childrenTasks.Add(childDeleteTask)
        End If

        ' The task name has the form "Resource {type display name} {display index}".
        deleteTask = New DeleteBacnetResourceTask(String.Format("Resource {0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType), Me.GetIndexToDisplay), platform, Me.GetType, Me.Index, childrenTasks)

        Me.Project.TaskManager.AddTask(deleteTask)
      End If

      Return deleteTask
    End Function

    ''' <summary>
    ''' The base class handles its own index change first, then the related children are moved to
    ''' the new index.
    ''' </summary>
    Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
      MyBase.OnIndexChanged(oldIndex, newIndex)
      UpdateResourceIndexes(oldIndex, newIndex)
    End Sub

    ''' <summary>
    ''' Unlike the getters, this never creates a missing child. It only renumbers children that
    ''' already have a relation, taking the first relation of each type.
    ''' </summary>
    Private Sub UpdateResourceIndexes(ByVal oldIndex As Integer, ByVal newIndex As Integer)
      If GetRelationsAsSource(GetType(BacnetMultiSensorTemperatureObjectResource)).Count > 0 Then
        UpdateResourceIndex(CType(GetRelationsAsSource(GetType(BacnetMultiSensorTemperatureObjectResource))(0).ToResource, BacnetObjectResource), oldIndex, newIndex)
      End If
      If GetRelationsAsSource(GetType(BacnetMultiSensorIlluminanceObjectResource)).Count > 0 Then
        UpdateResourceIndex(CType(GetRelationsAsSource(GetType(BacnetMultiSensorIlluminanceObjectResource))(0).ToResource, BacnetObjectResource), oldIndex, newIndex)
      End If
      If GetRelationsAsSource(GetType(BacnetMultiSensorRemoteTemperatureObjectResource)).Count > 0 Then
        UpdateResourceIndex(CType(GetRelationsAsSource(GetType(BacnetMultiSensorRemoteTemperatureObjectResource))(0).ToResource, BacnetObjectResource), oldIndex, newIndex)
      End If
    End Sub

    ''' <summary>
    ''' The name is replaced only if it still equals the default for the old index, so custom names
    ''' are kept. For example, "Multi Sensor 1 Sensor Temp" moved from index 0 to 2 becomes "Multi
    ''' Sensor 3 Sensor Temp". The index change and save always happen.
    ''' </summary>
    Private Sub UpdateResourceIndex(ByVal resource As BacnetObjectResource, ByVal oldindex As Integer, ByVal newIndex As Integer)
      If resource.ObjectName.Value.Equals(GetDefaultObjectResourceName(resource.GetType, oldindex)) Then
        resource.ObjectName.Value = GetDefaultObjectResourceName(resource.GetType, newIndex)
      End If
      Me.ResourceManager.ChangeResourceIndex(resource, newIndex)
      resource.Save()
    End Sub
#End Region

    ''' <summary>
    ''' Always returns False, so this resource reports that it can't be renumbered.
    ''' </summary>
    Public Overrides Function CanBeRenumbered() As Boolean
      Return False
    End Function
  End Class

End Namespace
