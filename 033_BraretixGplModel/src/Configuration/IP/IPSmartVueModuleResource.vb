' Represents one networked sensor module in the IP configuration and keeps it tied to its related
' resources: a scene configuration resource and one BACnet object resource per input type that the
' selected model supports. InternalSetupResource creates the scene configuration first. Register
' bindings need that configuration's scene manager to load, so they come second. Input objects are
' created or deleted after that to match the model's supported inputs. The bindings live in memory
' as a list and persist only as XML. InternalSave writes the list to XML, and a change to that XML
' property reloads the list. Input object indexes come from the owner's index, so renaming,
' re-indexing or pasting a module re-synchronises its input objects.
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization

Namespace Configuration.IP

  <Serializable,
DefaultResourceMode(ResourceMode.All),
Description("ComSensor"),
ResourceConfigurationInfo("SmartVueModule"),
ResourceBlockInfo(GetType(IPSmartVueModule)),
IncludeInStatistics(True),
  ObjectXmlReaderAttribute(GetType(IPResourceXmlReader)),
  ObjectXmlWriterAttribute(GetType(IPResourceXmlWriter))>
  Public Class IPSmartVueModuleResource
    Inherits IPResource

#Region " Constants "

    ''' <summary>
    ''' Base that GetObjectInstanceId adds to the owner-index and input-type terms.
    ''' </summary>
    Public Const ObjectInstanceIdOffset As Integer = 5000

#End Region

#Region " Attributes "

    ''' <summary>
    ''' Not serialized; BindingsXml is the persisted form, and this list is rebuilt from it on setup
    ''' and whenever that XML property changes.
    ''' </summary>
    <NonSerialized>
    Private m_RegisterBindings As List(Of SmartVueBindingInfo) = New List(Of SmartVueBindingInfo)

    ''' <summary>
    ''' Cache for OnGetSmartVueModels, filled on first use; GetFormattedObjectType relies on it
    ''' being filled before iterating.
    ''' </summary>
    <NonSerialized>
    Private m_ModelTypes As List(Of PropertyEnumMember)
#End Region

#Region " Properties "

    <Category("General"),
    SerializableProperty(False),
    XmlElementName("Name"),
    DisplayName("Object name")>
    Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
      Get
        Return DirectCast(Properties("ObjectName"), ReflectionMemberProperty(Of String))
      End Get
    End Property

    ''' <summary>
    ''' Returns the target of the first relation where this module is the source, or Nothing when it
    ''' has no relations yet.
    ''' </summary>
    Public ReadOnly Property Config As IPSmartVueSceneConfigurationResource
      Get
        Dim relations As List(Of ResourceRelationship) = Me.GetRelationsAsSource
        If relations.Count = 0 Then
          Return Nothing
        End If
        Return DirectCast(relations(0).ToResource, IPSmartVueSceneConfigurationResource)
      End Get
    End Property

    <Category("General"),
    DisplayName("Model"),
    CustomEnumProvider("OnGetSmartVueModels", False, True),
    DefaultValue(0),
    ResourceDrivenUserTrigger(True)>
    Public ReadOnly Property ModelType As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("ModelType"), GenericProperty(Of Integer))
      End Get
    End Property

    ''' <summary>
    ''' Despite the property name, this is the subnet ID. IsMacAddressAlreadyInUse requires it to be
    ''' unique among modules, and validation enforces that.
    ''' </summary>
    <Category("General"),
Range(1, 12),
    DisplayName("Subnet ID"),
    DefaultValue(1)>
    Public ReadOnly Property MacAddress As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("MacAddress"), GenericProperty(Of Integer))
      End Get
    End Property

    Public ReadOnly Property RegisterBindings As List(Of SmartVueBindingInfo)
      Get
        Return m_RegisterBindings
      End Get
    End Property

    <XmlVisible(False),
Browsable(False)>
    Public ReadOnly Property BindingsXml As GenericProperty(Of String)
      Get
        Return DirectCast(Properties("BindingsXml"), GenericProperty(Of String))
      End Get
    End Property

    Protected Overrides ReadOnly Property ManageRelationsFirst As Boolean
      Get
        Return True
      End Get
    End Property

    <Reportable(True, 30, "Type"),
    Browsable(False)>
    Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
      Get
        Return DirectCast(Properties("ReportableType"), CustomGenericProperty(Of String))
      End Get
    End Property

#End Region

#Region " Methods "

    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' BindingsXml is written as a separate outer object whose file name carries Index + 1, so
    ''' index 0 writes to a name ending in Bindings1.xml. A null value is written as an empty
    ''' string.
    ''' </summary>
    Protected Overloads Overrides Sub SerializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
      If prop Is BindingsXml Then
        info.AddValue(BindingsXml.Name, New OuterableObject(String.Format("Config\IP\ComSensors\ComSensorBindings{0}.xml", Index + 1), If(BindingsXml.Value, String.Empty)))
      Else
        MyBase.SerializeProperty(prop, info)
      End If
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' ObjectName is inserted just before ObjectDescription, so it appears ahead of it in the
      ' property list.
      Me.Properties.Insert(Me.Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))

      Me.Properties.Add(New GenericProperty(Of Integer)(Me, "ModelType"))
      Me.Properties.Add(New GenericProperty(Of Integer)(Me, "MacAddress"))
      Me.Properties.Add(New GenericProperty(Of String)(Me, "BindingsXml"))
      Me.Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedObjectType))

      ' Index -1 gets 255. Otherwise the default is Index + 1, so index 0 starts at 1 and index 11
      ' at 12, the upper end of the declared range.
      If Me.Index = -1 Then
        Me.MacAddress.Value = 255
      Else
        Me.MacAddress.Value = Me.Index + 1
      End If

      Me.MacAddress.KeepDefaultOnClone = True

      Me.ObjectName.PropertyResetValue = String.Empty

      ' Saves so the initial values just assigned are committed before the resource is used.
      Me.Save()
    End Sub

    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      'Creates the associated scene configuration resource automatically
      Dim config As IPSmartVueSceneConfigurationResource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(IPSmartVueSceneConfigurationResource), 0), IPSmartVueSceneConfigurationResource)

      ' The relation must exist before Config is read below, because Config finds the scene
      ' configuration through this module's source relations.
      Me.ResourceManager.AddRelation(Me, config, ResourceRelationshipType.Association)

      If Me.Config IsNot Nothing Then
        ' Loading needs the configuration's scene manager, which is why bindings load only after
        ' the relation is in place.
        Me.m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(Me.BindingsXml.Value, Me.Config.SceneManager)
      End If

      'Creates Associated input resource who doesn't exist for the assigned input type
      For Each inputType In {SmartVueInputType.OnOff, SmartVueInputType.Motion, SmartVueInputType.LightFlow, SmartVueInputType.SpaceTemp}
        ' With autoCreate set, a supported input with no object gets one created. An unsupported
        ' input returns an existing object only if one is already related, and that object is then
        ' deleted.
        Dim inputResource As BacnetIPSmartVueObjectResource = GetInputResource(inputType, True)
        If Not SupportsInputType(inputType) AndAlso inputResource IsNot Nothing Then
          inputResource.Delete()
        End If
      Next
    End Sub

    ''' <summary>
    ''' Looks for an existing related object of the requested input type first. Only if none exists
    ''' and the model supports the type does it create one, name it "&lt;module name&gt; &lt;input
    ''' description&gt;", relate it and save it.
    ''' </summary>
    Public Function GetInputResource(type As SmartVueInputType, autoCreate As Boolean) As BacnetIPSmartVueObjectResource
      For Each relation In Me.GetRelationsAsSource(GetType(BacnetIPSmartVueObjectResource))
        If DirectCast(relation.ToResource, BacnetIPSmartVueObjectResource).InputType.Value = type Then
          Return DirectCast(relation.ToResource, BacnetIPSmartVueObjectResource)
        End If
      Next

      If Not SupportsInputType(type) Then
        Return Nothing
      End If

      If autoCreate Then
        Dim res As BacnetIPSmartVueObjectResource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(BacnetIPSmartVueObjectResource), GetInputResourceIndex(type)), BacnetIPSmartVueObjectResource)
        res.ObjectName.Value = Me.GetDefaultNameToDisplay & " " & EnumTools.GetEnumMemberDescription(GetType(SmartVueInputType), type)
        res.InputType.Value = type

        Me.ResourceManager.AddRelation(Me, res, ResourceRelationshipType.Association)

        res.Save()

        Return res
      End If

      Return Nothing
    End Function

    Public Function GetInputResourceIndex(type As SmartVueInputType) As Integer
      Return GetInputResourceIndex(Me.Index, type)
    End Function

    ''' <summary>
    ''' Each owner gets a block of ten slots above 5000. Owner index 2 with an input type whose
    ''' numeric value is 1 gives 5000 + 3 * 10 + 1 = 5031.
    ''' </summary>
    Public Shared Function GetInputResourceIndex(ownerIndex As Integer, type As SmartVueInputType) As Integer
      Return 5000 + (ownerIndex + 1) * 10 + CInt(type)
    End Function

    ''' <summary>
    ''' Before serializing, bindings are cleaned against the resource manager. Serializing then
    ''' keeps BindingsXml in step with the in-memory list that callers edit through
    ''' RegisterBindings.
    ''' </summary>
    Protected Overrides Sub InternalSave()
      MyBase.InternalSave()

      If Me.RegisterBindings IsNot Nothing Then
        SmartVueBindingInfoObjectHelper.CleanRegisterBindingsInfo(Me.RegisterBindings, Me.ResourceManager)
        Me.BindingsXml.Value = SmartVueBindingInfoObjectHelper.SaveRegisterBindingsToXml(Me.RegisterBindings)
        Me.BindingsXml.Save()
      End If
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: platform type, base validation, subnet ID uniqueness, scene
    ''' configuration, then register bindings. The first failure throws, and later checks are
    ''' skipped.
    ''' </summary>
    Public Overrides Sub ValidateConfiguration(platform As Braretix.Gpl.Model.Platforms.Platform)
      If TypeOf platform IsNot IPPlatform Then
        Throw New InvalidConfigurationException("The SmartVue object used is not supported by the current device.")
      End If

      MyBase.ValidateConfiguration(platform)

      If Me.IsMacAddressAlreadyInUse Then
        Throw New InvalidConfigurationException(String.Format("More than one ComSensor share the same {0}.", Me.MacAddress.DisplayName))
      End If

      Me.Config.ValidateConfiguration(platform)

      Dim compilationOutput As New IPSmartVueCompilationOutput()
      Me.CompileRegisterBindings(compilationOutput)

      If compilationOutput.CompilationFailed Then
        ' The count picks the plural, so 1 gives "1 error" and 3 gives "3 errors".
        Throw New InvalidConfigurationException(String.Format("There are {0} error{1} in the ComSensor which prevent the configuration from being sent to the device.", compilationOutput.NumberOfFatalErrors, IIf(compilationOutput.NumberOfFatalErrors = 1, String.Empty, "s")))
      End If
    End Sub

    ''' <summary>
    ''' True when any other module of this type in the manager has the same subnet ID value as this
    ''' one.
    ''' </summary>
    Public Function IsMacAddressAlreadyInUse() As Boolean
      Dim comSensors As List(Of IPSmartVueModuleResource) = Me.ResourceManager.GetResources(Of IPSmartVueModuleResource)().FindAll(Function(res) Not res Is Me)

      Return (From otherDevice In comSensors Order By otherDevice.MacAddress.Value).FirstOrDefault(Function(otherDevice) otherDevice.MacAddress.Value = Me.MacAddress.Value) IsNot Nothing
    End Function

    ''' <summary>
    ''' Collects errors without throwing. Each non-null binding gets at most one error, chosen in
    ''' this order: target object gone, hardware input not configured, hardware output unassigned.
    ''' </summary>
    Public Sub CompileRegisterBindings(ByVal output As SmartVueCompilationOutput)
      For Each binding As SmartVueBindingInfo In Me.m_RegisterBindings
        If binding IsNot Nothing Then
          Dim resource As BacnetIPObjectResource = binding.GetResourceFromObjectIdentifier(Me.ResourceManager)

          ' A binding whose numeric identifier equals UInteger.MaxValue is exempt from the
          ' missing-object error even when no name resolves.
          If [String].IsNullOrEmpty(binding.GetResourceNameFromObjectIdentifier(Me.ResourceManager)) AndAlso binding.NumericObjectIdentifier.Value <> UInteger.MaxValue Then
            output.AddError("The BACnet object is no longer available.", ErrorSeverity.Critical, binding.Register.Value)
          ElseIf TypeOf resource Is BacnetIPHardwareInputResource AndAlso DirectCast(resource, BacnetIPHardwareInputResource).SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Disconnected Then
            output.AddError(String.Format("The BACnet object is not valid: the {0} is not configured.", DirectCast(resource, BacnetIPHardwareInputResource).GetDefaultNameToDisplay), ErrorSeverity.Critical, binding.Register.Value)
          ElseIf TypeOf resource Is BacnetIPHardwareOutputResource AndAlso DirectCast(resource, BacnetIPHardwareOutputResource).SignalType.Value = BacnetIPOutputSignalType.Unassigned Then
            output.AddError(String.Format("The BACnet object is not valid: the {0} is not configured.", DirectCast(resource, BacnetIPHardwareOutputResource).GetDefaultNameToDisplay), ErrorSeverity.Critical, binding.Register.Value)
          End If
        End If
      Next
    End Sub

    Protected Sub WriteDataPropertyToStream(stream As MemoryStream, prop As ResourceProperty)
    End Sub

    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
      MyBase.OnResourcePropertyChanged(e)

      ' A change to the XML rebuilds the binding list so both forms agree.
      If e.Property Is Me.BindingsXml Then
        Me.UpdateRegisterBindings()
      ElseIf e.Property Is Me.ModelType AndAlso Not Me.InDeserializationProcess Then
        For Each inputType In {SmartVueInputType.OnOff, SmartVueInputType.Motion, SmartVueInputType.LightFlow, SmartVueInputType.SpaceTemp}
          Dim inputResource As BacnetIPSmartVueObjectResource = GetInputResource(inputType, True)
          If Not SupportsInputType(inputType) AndAlso inputResource IsNot Nothing Then
            inputResource.Delete()
          End If
        Next
      ElseIf e.Property Is Me.ObjectName AndAlso Not Me.InDeserializationProcess Then
        For Each inputType In {SmartVueInputType.OnOff, SmartVueInputType.Motion, SmartVueInputType.LightFlow, SmartVueInputType.SpaceTemp}
          Dim inputResource As BacnetIPSmartVueObjectResource = GetInputResource(inputType, True)
          If inputResource IsNot Nothing AndAlso inputResource.ObjectName.Value.StartsWith(CStr(e.OldValue)) Then
            inputResource.ObjectName.Value = ObjectName.Value & inputResource.ObjectName.Value.Remove(0, CStr(e.OldValue).Length)
          End If
        Next
      End If
    End Sub

    Friend Sub UpdateRegisterBindings()
      If Me.Config IsNot Nothing Then
        Me.m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(Me.BindingsXml.Value, Me.Config.SceneManager)
      End If
    End Sub

    ''' <summary>
    ''' The input term is the type's value plus 1. Index 2 with an input type of value 1 gives 5000
    ''' + 30 + 2 = 5032.
    ''' </summary>
    Public Function GetObjectInstanceId(inputType As SmartVueInputType) As Integer
      Return ObjectInstanceIdOffset + (Me.Index + 1) * 10 + (inputType + 1)
    End Function

    ''' <summary>
    ''' Motion maps to a binary input object; every other input type maps to an analog input with
    ''' the same instance numbering.
    ''' </summary>
    Public Function GetObjectIdentifier(inputType As SmartVueInputType) As Network.Data.Bacnet.ObjectIdentifier
      Dim instanceId As Integer = Me.GetObjectInstanceId(inputType)
      Dim objectType As Network.Data.Bacnet.ObjectType = If(inputType = SmartVueInputType.Motion, Network.Data.Bacnet.ObjectType.BinaryInput, Network.Data.Bacnet.ObjectType.AnalogInput)

      Return New Network.Data.Bacnet.ObjectIdentifier(objectType, instanceId)
    End Function

    ''' <summary>
    ''' The current model's enum field lists its inputs as SupportedSmartVueInputTypeAttribute
    ''' entries. The result is True only if one of them matches, and a model with no such attribute
    ''' supports nothing.
    ''' </summary>
    Public Function SupportsInputType(inputType As SmartVueInputType) As Boolean
      Dim modelName As String = [Enum].GetName(GetType(SmartVueModelType), Me.ModelType.Value)
      Dim field As Reflection.FieldInfo = GetType(SmartVueModelType).GetField(modelName)

      If field.IsDefined(GetType(SupportedSmartVueInputTypeAttribute), False) Then
        Dim attributes As SupportedSmartVueInputTypeAttribute() = DirectCast(field.GetCustomAttributes(GetType(SupportedSmartVueInputTypeAttribute), False), SupportedSmartVueInputTypeAttribute())

        For Each att In attributes
          If att.InputType = inputType Then
            Return True
          End If
        Next
      End If

      Return False
    End Function

    ''' <summary>
    ''' The cache and the returned list are separate copies, so callers that modify the result do
    ''' not alter the cached members.
    ''' </summary>
    Protected Function OnGetSmartVueModels() As List(Of PropertyEnumMember)
      If m_ModelTypes IsNot Nothing Then
        Return New List(Of PropertyEnumMember)(m_ModelTypes)
      End If

      Dim items As New List(Of PropertyEnumMember)()
      AddPropertyEnumMember(OdmInfo.ECSmartVue, items)
      AddPropertyEnumMember(OdmInfo.ECSmartVueC, items)
      AddPropertyEnumMember(OdmInfo.ECSmartVueH, items)
      AddPropertyEnumMember(OdmInfo.ECSmartVueCH, items)
      AddPropertyEnumMember(OdmInfo.ECSmartVueM, items)
      AddPropertyEnumMember(OdmInfo.ECSmartVueCM, items)
      AddPropertyEnumMember(OdmInfo.ECSmartVueHM, items)
      AddPropertyEnumMember(OdmInfo.ECSmartVueCHM, items)

      m_ModelTypes = New List(Of PropertyEnumMember)(items)

      Return items
    End Function

    ''' <summary>
    ''' Accepts only values ending in ';' followed by one or two digits. "Name;7" becomes member 7
    ''' labelled "Name", and values with no number or with three digits are skipped.
    ''' </summary>
    Private Sub AddPropertyEnumMember(value As String, items As List(Of PropertyEnumMember))
      If value Like "*;#" OrElse value Like "*;##" Then
        items.Add(New PropertyEnumMember(CInt(value.Substring(value.LastIndexOf(";") + 1)), value.Substring(0, value.LastIndexOf(";"))))
      End If
    End Sub

    Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
      MyBase.NotifyRelationAdded(relation)

      If TypeOf relation.ToResource Is BacnetIPSmartVueObjectResource Then
        ' An object copied in (Duplicate, Paste) takes the place of the one this module already holds for its input type.
        Dim held As ResourceUsageInfo = Me.ResourceManager.GetResourceInfo(relation.ToResource.GetType(), GetInputResourceIndex(DirectCast(relation.ToResource, BacnetIPSmartVueObjectResource).InputType.Value))
        If held IsNot Nothing AndAlso held IsNot relation.ToResource Then held.Delete()
        ' Moves the incoming object to this owner's slot for its input type, so it occupies the
        ' index computed by GetInputResourceIndex.
        UpdateAccociatedObjectResourceIndex(Me.Index, DirectCast(relation.ToResource, BacnetIPSmartVueObjectResource))

        If Not Me.InDeserializationProcess Then
          ' Outside deserialization, the object takes its default display name rather than the
          ' copied one.
          relation.ToResource.Name = relation.ToResource.GetDefaultNameToDisplay()
        End If
      End If
    End Sub

    Private Sub UpdateResourcesIndex(ownerIndex As Integer)
      Dim relations As List(Of ResourceRelationship) = Me.ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPSmartVueObjectResource))
      For Each relation In relations
        UpdateAccociatedObjectResourceIndex(ownerIndex, DirectCast(relation.ToResource, BacnetIPSmartVueObjectResource))
      Next
    End Sub

    ''' <summary>
    ''' Re-indexes only when the index differs from the computed slot, avoiding needless
    ''' ChangeResourceIndex calls.
    ''' </summary>
    Private Sub UpdateAccociatedObjectResourceIndex(ownerIndex As Integer, resource As BacnetIPSmartVueObjectResource)
      Dim resourceId As Integer = Me.GetInputResourceIndex(ownerIndex, resource.InputType.Value)

      If resource.Index <> resourceId Then
        Me.ResourceManager.ChangeResourceIndex(resource, resourceId)
      End If
    End Sub

    ''' <summary>
    ''' Input objects follow their owner. A module moving from index 0 to 3 moves an input from slot
    ''' 5010 + t to 5040 + t.
    ''' </summary>
    Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
      MyBase.OnIndexChanged(oldIndex, newIndex)
      UpdateResourcesIndex(newIndex)
    End Sub

    Public Overrides Sub ChangeMeasurementSystem(newSystem As Network.Data.MeasurementSystem)
      MyBase.ChangeMeasurementSystem(newSystem)
      ' ModelType is marked as a resource-driven trigger, so dependants are refreshed after the
      ' unit system changes.
      Me.UpdateResourceDrivenUsers()
    End Sub

    ''' <summary>
    ''' Supplies the report "Type" column by mapping the numeric model value to its label. It builds
    ''' the model cache first if needed and returns "" for a value not in the list.
    ''' </summary>
    Private Function GetFormattedObjectType() As String
      If m_ModelTypes Is Nothing Then
        Me.OnGetSmartVueModels()
      End If

      For Each item In m_ModelTypes
        If Me.ModelType.Value = item.NumericValue Then
          Return item.Name
        End If
      Next

      Return ""
    End Function

    Public Overrides Sub Delete()
      ' The scene configuration is reset only when there is no manager or the manager lists no
      ' resources of this type. Base deletion follows in every case.
      Dim resources As List(Of ResourceUsageInfo) = Me.ResourceManager?.GetResources(Me.GetType)
      If resources Is Nothing OrElse resources.Count = 0 Then
        If Config IsNot Nothing Then
          Config.ResetConfiguration()
        End If
      End If

      MyBase.Delete()
    End Sub


#End Region

  End Class

End Namespace
