Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.IP
''' <summary>
''' Multi sensor resource.
''' </summary>
<Serializable()> _
<ComponentModel.Description("Multi Sensor")> _
<IncludeInStatistics(True)> _
<DefaultResourceMode(ResourceMode.Include Or ResourceMode.Exclusive Or ResourceMode.All)> _
<ResourceConfigurationInfo("MultiSensor")> _
<ResourceBlockInfo(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.IPMultiSensor))> _
<Braretix.Shared.ObjectRead.Xml.ObjectXmlReader(GetType(IPMultiSensorResourceXmlReader))> _
<Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(IPMultiSensorResourceXmlWriter))> _
Public Class IPMultiSensorResource

   Inherits IPResource

#Region " Contants "


   ''' <summary>
   ''' Offset index of the resources containing the multi sensor objects.
   ''' </summary>
   ''' <remarks>The layout is defined as follow (this is a decimal value):
   ''' MultiSensorObjectsResourceIndexOffset + (10 * (module index + 1)) + input type</remarks>
   Public Const MultiSensorObjectsResourceIndexOffset As Integer = 7000

#End Region

#Region " Fields "


   ''' <summary>
   ''' List of supported input types.
   ''' </summary>
   Private Shared _SupportedInputTypes As IReadOnlyCollection(Of IPMultiSensorInputType) = New IPMultiSensorInputType() {
      IPMultiSensorInputType.SensorTemperature,
      IPMultiSensorInputType.SensorIlluminance,
      IPMultiSensorInputType.RemoteTemperature
    }

#End Region

#Region "Properties"


   ''' <summary>
   ''' Excluded from serialization by attribute; in XML it is written under the element "Name".
   ''' </summary>
   <Category("General")>
   <DisplayName("Object name")>
   <[Shared].Properties.SerializableProperty(False)>
   <[Shared].Properties.XmlElementName("Name")>
   Public ReadOnly Property ObjectName As [Shared].Properties.ReflectionMemberProperty(Of String)
      Get
         Return DirectCast(Me.Properties("ObjectName"), [Shared].Properties.ReflectionMemberProperty(Of String))
      End Get
   End Property

   <Category("Calibration")>
   <DisplayName("Lux offset")>
   <DefaultValue(0)>
   Public Overridable ReadOnly Property LuxOffset As Network.Data.PropertyWithUnits(Of Integer)
      Get
         Return DirectCast(Me.Properties("LuxOffset"), Network.Data.PropertyWithUnits(Of Integer))
      End Get
   End Property

   <Category("Calibration")>
   <DisplayName("Sensor temperature offset")>
   <DefaultValue(0)>
   Public ReadOnly Property SensorTemperatureOffset As Network.Data.PropertyWithUnits(Of Single)
      Get
         Return DirectCast(Me.Properties("SensorTemperatureOffset"), Network.Data.PropertyWithUnits(Of Single))
      End Get
   End Property

   <Category("Calibration")>
   <DisplayName("Remote temperature offset")>
   <DefaultValue(0)>
   Public ReadOnly Property RemoteTemperatureOffset As Network.Data.PropertyWithUnits(Of Single)
      Get
         Return DirectCast(Me.Properties("RemoteTemperatureOffset"), Network.Data.PropertyWithUnits(Of Single))
      End Get
   End Property

   ''' <summary>
   ''' Valid range is 1 to 10 with 1 as the default, so 0 is not an accepted sensitivity.
   ''' </summary>
   <Category("Calibration")>
   <DisplayName("Motion sensitivity")>
   <DefaultValue(1)>
   <[Shared].Properties.Range(1, 10)>
   Public ReadOnly Property MotionSensitivity As [Shared].Properties.GenericProperty(Of Integer)
      Get
         Return DirectCast(Me.Properties("MotionSensitivity"), [Shared].Properties.GenericProperty(Of Integer))
      End Get
   End Property


   ''' <summary>
   ''' Stored in milliseconds; the default 15000 is shown as 15 seconds once the display unit is
   ''' switched in InitializeProperties.
   ''' </summary>
   <Category("Options")>
   <DisplayName("Sensor timeout")>
   <DefaultValue(15000)>
   Public Overridable ReadOnly Property SensorTimeout As Network.Data.PropertyWithUnits(Of Integer)
      Get
         Return DirectCast(Me.Properties("SensorTimeout"), Network.Data.PropertyWithUnits(Of Integer))
      End Get
   End Property

   ''' <summary>
   ''' Stored in milliseconds; the default 1200000 is shown as 20 minutes once the display unit is
   ''' switched in InitializeProperties.
   ''' </summary>
   <Category("Options")>
   <DisplayName("Remote timeout")>
   <DefaultValue(1200000)>
   Public Overridable ReadOnly Property RemoteTimeout As Network.Data.PropertyWithUnits(Of Integer)
      Get
         Return DirectCast(Me.Properties("RemoteTimeout"), Network.Data.PropertyWithUnits(Of Integer))
      End Get
   End Property

   ''' <summary>
   ''' List of supported input types.
   ''' </summary>
   Public Shared ReadOnly Property SupportedInputTypes As IReadOnlyCollection(Of IPMultiSensorInputType)
      Get
         Return _SupportedInputTypes
      End Get
   End Property

#End Region

#Region " Constructor "

   Public Sub New(ByVal index As Integer)
      MyBase.New(index)
   End Sub

   Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
   End Sub

#End Region

#Region " Methods "

#Region " Resource "

   ''' <summary>
   ''' Initializes additional properties to the one created in the base class.
   ''' </summary>
   Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()


      '   Add the object name property.
      Me.Properties.Insert(Me.Properties.IndexOf(Me.ObjectDescription), New [Shared].Properties.ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))


      '   Add the calibration properties.
      Me.Properties.Add(New Network.Data.PropertyWithUnits(Of Single)(Me, "SensorTemperatureOffset", Network.Data.Units.EngineeringUnits.DeltaDegreesCelsius))
      Me.Properties.Add(New Network.Data.PropertyWithUnits(Of Integer)(Me, "LuxOffset", Network.Data.Units.EngineeringUnits.Luxes))
      Me.Properties.Add(New Network.Data.PropertyWithUnits(Of Single)(Me, "RemoteTemperatureOffset", Network.Data.Units.EngineeringUnits.DeltaDegreesCelsius))
      Me.Properties.Add(New [Shared].Properties.GenericProperty(Of Integer)(Me, "MotionSensitivity"))


      '   Add the periodic message rate properties.
      Me.Properties.Add(New Network.Data.PropertyWithUnits(Of Integer)(Me, "SensorTimeout", Network.Data.Units.EngineeringUnits.Milliseconds))
      Me.Properties.Add(New Network.Data.PropertyWithUnits(Of Integer)(Me, "RemoteTimeout", Network.Data.Units.EngineeringUnits.Milliseconds))

      '   Change the displayed units to match the audit standard tables.
      Me.SensorTimeout.Units = Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Seconds)
      ' Only the displayed unit changes here; the base unit stays Milliseconds as created above,
      ' so stored values such as 15000 remain in milliseconds.
      Me.RemoteTimeout.Units = Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Minutes)


      '   Lock down multi sensor units.
      Me.LuxOffset.FreezeUnits = True
      Me.SensorTemperatureOffset.FreezeUnits = True
      Me.RemoteTemperatureOffset.FreezeUnits = True
      Me.SensorTimeout.FreezeUnits = True
      Me.RemoteTimeout.FreezeUnits = True

      '   Default name is empty.
      Me.ObjectName.PropertyResetValue = String.Empty

      '   Save changes.
      Me.Save()
   End Sub


   ''' <summary>
   ''' Setups the inputs resources.
   ''' </summary>
   Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      '   Initialize calibration units.
      Dim units As Network.Data.Units.EngineeringUnits = If(Me.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric, Network.Data.Units.EngineeringUnits.DeltaDegreesCelsius, Network.Data.Units.EngineeringUnits.DeltaDegreesFahrenheit)
      ' Offsets are differences, so delta units apply: an offset of 1 delta °C is 1.8 delta °F,
      ' with no 32-degree shift. The same choice is repeated in ChangeMeasurementSystem and the
      ' two must stay in step.
      Me.SensorTemperatureOffset.SetBaseUnits(Network.Data.Units.UnitsManager.GetUnit(units))
      Me.RemoteTemperatureOffset.SetBaseUnits(Network.Data.Units.UnitsManager.GetUnit(units))

      '   Make sure the input resources exist.
      Me.GetInputResource(IPMultiSensorInputType.SensorTemperature, True)
      ' These calls mirror the shared supported-type list, so a type added to that list also needs
      ' a call here. GetInputResource returns Nothing for a type the module does not support.
      Me.GetInputResource(IPMultiSensorInputType.SensorIlluminance, True)
      Me.GetInputResource(IPMultiSensorInputType.RemoteTemperature, True)
   End Sub

#End Region

#Region " Inputs management "

   ''' <summary>
   ''' Returns the list of input types supported on this module.
   ''' </summary>
   Public Overridable Function GetSupportedInputTypes() As IReadOnlyCollection(Of IPMultiSensorInputType)
      ' Overridable so a derived module can narrow the list; SupportsInputType, GetInputResource
      ' and the rename loop all follow this call rather than the shared field.
      Return SupportedInputTypes
   End Function

   ''' <summary>
   ''' Returns true if the specified input type is supported on this module.
   ''' </summary>
   Public Function SupportsInputType(ByVal inputType As IPMultiSensorInputType) As Boolean
      Return Me.GetSupportedInputTypes.Contains(inputType)
   End Function


   ''' <summary>
   ''' Searches for the resource used for configuring the specified input type.
   ''' If resource is not found and autoCreate is True, the resource is created.
   ''' </summary>
   Public Function GetInputResource(ByVal type As IPMultiSensorInputType, ByVal autoCreate As Boolean) As BacnetIPMultiSensorObjectResource
      '   Make sure this input is supported by the module.
      If Not Me.SupportsInputType(type) Then Return Nothing

      '   Look for the input resource.
      Dim resource As BacnetIPMultiSensorObjectResource = Me.GetModuleInputResources.FirstOrDefault(Function(r) (r.InputType.Value = type))
      ' Returns the first child with this input type; if two exist, the others are never returned
      ' here.
      If resource IsNot Nothing Then Return resource
      '   If not found but need auto creation.
      If Not autoCreate Then Return Nothing


      '   Create the new resource with a computed resource index based on module index, input type and resource index base.
      Dim resourceIndex As Integer = MultiSensorObjectsResourceIndexOffset + ((Me.Index + 1) * 10) + type
      ' InputType is assigned before the module is related to this resource, and
      ' NotifyRelationAdded reads it to recompute the index.
      resource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(BacnetIPMultiSensorObjectResource), resourceIndex), BacnetIPMultiSensorObjectResource)

      '   Setup object name.
      resource.ObjectName.Value = Me.GetDefaultNameToDisplay &
                                   " " & [Shared].Tools.EnumTools.GetEnumMemberDescription(GetType(IPMultiSensorInputType), type)

      '   Setup input type.
      resource.InputType.Value = type

      '   Create relationship between the owner module and this input resource.
      Me.ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.Association)

      '   Save changes.
      resource.Save()

      '   Return the created resource.
      Return resource
   End Function

   ''' <summary>
   ''' Returns the list of Multi Sensor objects resources hosted on this module.
   ''' </summary>
   Public Function GetModuleInputResources() As List(Of BacnetIPMultiSensorObjectResource)
      ' A new list is built on every call; it is empty, never Nothing, when the module has no
      ' children.
      Dim resources As New List(Of BacnetIPMultiSensorObjectResource)

      '   Convert the relation to IO resources.
      For Each rel As ResourceRelationship In Me.GetRelationsAsSource(GetType(BacnetIPMultiSensorObjectResource))
         ' The relations are filtered by this type, so the cast holds.
         resources.Add(CType(rel.ToResource, BacnetIPMultiSensorObjectResource))
      Next rel
      '   Return result.
      Return resources
   End Function

   ''' <summary>
   ''' Skipped during deserialization, so loading a project neither renames nor creates child
   ''' objects.
   ''' </summary>
   Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
      MyBase.OnResourcePropertyChanged(e)

      '   If the module name changes, make sure to update the MultiSensor object name.
      If e.Property Is Me.ObjectName AndAlso Not Me.InDeserializationProcess Then

         '   Update the name of all multi sensor objects resources.
         For Each inputType In Me.GetSupportedInputTypes
            '   Get Multi Sensor object .
            Dim resource As BacnetIPMultiSensorObjectResource = Me.GetInputResource(inputType, True)

            '   If name starts with previous module name, replace it with the new module name.
            If resource IsNot Nothing AndAlso
                            resource.ObjectName.Value.StartsWith(CStr(e.OldValue)) Then
               ' Only the old prefix is replaced: renaming "AHU1" to "AHU2" turns "AHU1 Input"
               ' into "AHU2 Input", while a child whose name no longer starts with "AHU1" keeps
               ' its name. The loop passes autoCreate True, so a missing child is created during
               ' the rename.
               resource.ObjectName.Value = Me.ObjectName.Value &
                           resource.ObjectName.Value.Remove(0, CStr(e.OldValue).Length)
            End If
         Next

      End If

   End Sub

   Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As Network.Data.MeasurementSystem)
      MyBase.ChangeMeasurementSystem(newSystem)

      '   Initialize calibration units.
      Dim units As Network.Data.Units.EngineeringUnits = If(newSystem = Network.Data.MeasurementSystem.Metric, Network.Data.Units.EngineeringUnits.DeltaDegreesCelsius, Network.Data.Units.EngineeringUnits.DeltaDegreesFahrenheit)
      ' Mirrors the unit choice in InternalSetupResource; only the base unit of the two
      ' temperature offsets depends on the measurement system.
      Me.SensorTemperatureOffset.SetBaseUnits(Network.Data.Units.UnitsManager.GetUnit(units))
      Me.RemoteTemperatureOffset.SetBaseUnits(Network.Data.Units.UnitsManager.GetUnit(units))

      '   Update resources if used in calculations.
      Me.UpdateResourceDrivenUsers()
   End Sub

#End Region

#Region " Relationship "

   ''' <summary>
   ''' The index is realigned for every child relation, including while loading; the name is reset
   ''' only outside deserialization, so saved names survive a load.
   ''' </summary>
   Protected Overrides Sub NotifyRelationAdded(ByVal relation As ResourceRelationship)
      MyBase.NotifyRelationAdded(relation)

      '   Check if the relation points to module I/O.
      If TypeOf relation.ToResource Is BacnetIPMultiSensorObjectResource Then
         '   An object copied in (Duplicate, Paste) takes the place of the one this module already holds for its input type.
         Dim held As ResourceUsageInfo = Me.ResourceManager.GetResourceInfo(relation.ToResource.GetType(), MultiSensorObjectsResourceIndexOffset + ((Me.Index + 1) * 10) + DirectCast(relation.ToResource, BacnetIPMultiSensorObjectResource).InputType.Value)
         If held IsNot Nothing AndAlso held IsNot relation.ToResource Then held.Delete()
         '   Update resource's index.
         Me.UpdateAssocietedObjectResourceIndex(Me.Index, DirectCast(relation.ToResource, BacnetIPMultiSensorObjectResource))

         '   Update name.
         If Not Me.InDeserializationProcess Then relation.ToResource.Name = relation.ToResource.GetDefaultNameToDisplay
      End If
   End Sub

   ''' <summary>
   ''' Updates the resource index of all objects associated to this module.
   ''' </summary>
   Private Sub UpdateResourcesIndex(ByVal ownerIndex As Integer)
      '   Get ALL relationship to module I/Os.
      Dim relations As List(Of ResourceRelationship) = Me.ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPMultiSensorObjectResource))

      '   Update related resources index.
      For Each relation As ResourceRelationship In relations
         Me.UpdateAssocietedObjectResourceIndex(ownerIndex, DirectCast(relation.ToResource, BacnetIPMultiSensorObjectResource))
      Next relation
   End Sub

   ''' <summary>
   ''' Uses the same formula as GetInputResource, keyed on the child's stored InputType rather than
   ''' on its current index.
   ''' </summary>
   Private Sub UpdateAssocietedObjectResourceIndex(ByVal ownerIndex As Integer, ByVal resource As BacnetIPMultiSensorObjectResource)
      '   Compute the new resource index.
      Dim resourceIndex As Integer = MultiSensorObjectsResourceIndexOffset + ((ownerIndex + 1) * 10) + resource.InputType.Value
      '   Check if resource should change index.
      If resource.Index <> resourceIndex Then
         ' Reached only when the index differs, so an unchanged module index causes no index
         ' change.
         Me.ResourceManager.ChangeResourceIndex(resource, resourceIndex, False)
      End If
   End Sub

#End Region

#Region " Index handling "

   ''' <summary>
   ''' Moving the module renumbers its children: going from index 0 to 3 moves a child with input
   ''' type value 1 from 7011 to 7041.
   ''' </summary>
   Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
      MyBase.OnIndexChanged(oldIndex, newIndex)

      '   Make sure all module I/Os index are up to date.
      Me.UpdateResourcesIndex(newIndex)
   End Sub

#End Region

#End Region

End Class
End Namespace
