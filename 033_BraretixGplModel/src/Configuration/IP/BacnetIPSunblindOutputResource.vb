' Represents one sunblind output of a light and sunblind module as a project resource. Its
' settings live as named entries in the inherited Properties collection, and each typed getter
' casts one of them back out. Each output owns two child output-object resources, one for rotation
' and one for translation. They are created during setup, placed at this resource's index plus a
' fixed per-type offset, renamed when the object name changes and re-indexed when this index
' moves. After loading, the settings are reapplied from the module catalogue by module identifier
' and programmer name. InsertIntoProject finds or creates the owning module in a target project,
' locates the matching output and copies this resource onto it.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Configuration.Common.LogicalTree
Imports Braretix.Network.Data
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.CodeLibrary

Namespace Configuration.IP

   ''' <summary>
   ''' Marked serializable with its XML reader and writer declared by attribute. The NonSerialized
   ''' fields below are not carried across binary serialization, so SunblindOutputInfo has to be
   ''' rebuilt in OnDeserializationProcessCompleted.
   ''' </summary>
   <Serializable()> _
   <Description("Sunblind Output")> _
   <IncludeInStatistics(True)> _
   <DefaultResourceMode(ResourceMode.All)> _
   <ResourceConfigurationInfo("BacnetSunblindOutput")> _
   <ResourceBlockInfo(GetType(BacnetIPSunblindOutput))> _
   <ObjectXmlReader(GetType(BacnetIPSunblindOutputResourceXmlReader))> _
   <ObjectXmlWriter(GetType(BacnetIPSunblindOutputResourceXmlWriter))> _
   Public Class BacnetIPSunblindOutputResource
      Inherits IPResource
      Implements ICustomProjectResourceInsertion

#Region "Fields"

      ''' <summary>
      ''' Spacing between this resource's index and the indexes of its child output objects;
      ''' GetSunblindOutputObjectOffset multiplies it per type.
      ''' </summary>
      Private Const ModuleIndexOffset As Integer = 10
      ''' <summary>
      ''' Held True only while OnDeserializationProcessCompleted reconfigures properties, and
      ''' cleared in that method's Finally block even when it exits early or throws.
      ''' </summary>
      <NonSerialized()> Private m_ManualChange As Boolean
      ''' <summary>
      ''' Catalogue entry last applied by ConfigureProperties. It is not serialized, so it stays
      ''' Nothing after loading until a matching entry is found and applied again.
      ''' </summary>
      <NonSerialized()> Private m_SunblindOutputInfo As SunblindOutputInfo

#End Region

#Region "Properties"

      <Category("General")> _
      <DisplayName("Object name")> _
      <Braretix.Shared.Properties.SerializableProperty(False)> _
      <Braretix.Shared.Properties.XmlElementName("Name")> _
      Public ReadOnly Property ObjectName As Braretix.Shared.Properties.ReflectionMemberProperty(Of String)
         Get
            ' Each typed getter casts the entry registered under the same key in
            ' InitializeProperties. The key string and generic type here must match that
            ' registration, or the DirectCast fails at run time.
            Return DirectCast(Me.Properties("ObjectName"), Braretix.Shared.Properties.ReflectionMemberProperty(Of String))
         End Get
      End Property

      ''' <summary>
      ''' Written to XML under the element name Address. InsertIntoProject compares it with a
      ''' module's Number to find the owning module.
      ''' </summary>
      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlElementName("Address")> _
      Public ReadOnly Property ModuleNumber As Braretix.Shared.Properties.GenericProperty(Of Integer)
         Get
            Return DirectCast(Me.Properties("ModuleNumber"), Braretix.Shared.Properties.GenericProperty(Of Integer))
         End Get
      End Property
      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property OutputNumber As Braretix.Shared.Properties.GenericProperty(Of Integer)
         Get
            Return DirectCast(Me.Properties("OutputNumber"), Braretix.Shared.Properties.GenericProperty(Of Integer))
         End Get
      End Property

      ''' <summary>
      ''' Overridable, so a derived resource can supply its own entry. IsOutputTypeSMI and the
      ''' reported Type column both read it.
      ''' </summary>
      <Browsable(False)> _
      Public Overridable ReadOnly Property OutputType As Braretix.Shared.Properties.GenericProperty(Of LightAndSunblindOutputType)
         Get
            Return DirectCast(Me.Properties("OutputType"), Braretix.Shared.Properties.GenericProperty(Of LightAndSunblindOutputType))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property TranslationTime As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("TranslationTime"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      ''' <summary>
      ''' The translation and rotation default actions share the XML element name RelinquishDefault.
      ''' The min and max positions below likewise share MinPresValue and MaxPresValue.
      ''' </summary>
      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlElementName("RelinquishDefault")> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property TranslationDefaultAction As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("TranslationDefaultAction"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlElementName("RelinquishDefault")> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationDefaultAction As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("RotationDefaultAction"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property TranslationReverseAction As Braretix.Shared.Properties.GenericProperty(Of Boolean)
         Get
            Return DirectCast(Me.Properties("TranslationReverseAction"), Braretix.Shared.Properties.GenericProperty(Of Boolean))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlElementName("MinPresValue")> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property TranslationMinPosition As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("TranslationMinPosition"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlElementName("MaxPresValue")> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property TranslationMaxPosition As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("TranslationMaxPosition"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationTime As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("RotationTime"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlElementName("MinPresValue")> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationMinPosition As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("RotationMinPosition"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlElementName("MaxPresValue")> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationMaxPosition As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("RotationMaxPosition"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationRealMinPosition As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("RotationRealMinPosition"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationRealMaxPosition As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("RotationRealMaxPosition"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationReverseAction As Braretix.Shared.Properties.GenericProperty(Of Boolean)
         Get
            Return DirectCast(Me.Properties("RotationReverseAction"), Braretix.Shared.Properties.GenericProperty(Of Boolean))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationSteps As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("RotationSteps"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlElementName("RotationInterStepDelay")> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationStepDelay As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("RotationStepDelay"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property RotationRatio As Braretix.Shared.Properties.GenericProperty(Of Single)
         Get
            Return DirectCast(Me.Properties("RotationRatio"), Braretix.Shared.Properties.GenericProperty(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property BootDelay As Braretix.Network.Data.PropertyWithUnits(Of Single)
         Get
            Return DirectCast(Me.Properties("BootDelay"), Braretix.Network.Data.PropertyWithUnits(Of Single))
         End Get
      End Property

      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property TypeId As Braretix.Shared.Properties.GenericProperty(Of Integer)
         Get
            Return DirectCast(Me.Properties("TypeId"), Braretix.Shared.Properties.GenericProperty(Of Integer))
         End Get
      End Property

      ''' <summary>
      ''' Matched ignoring case against catalogue output names after loading, and against existing
      ''' outputs in FindSunblindOutputFromModule.
      ''' </summary>
      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      Public ReadOnly Property ProgrammerName As Braretix.Shared.Properties.GenericProperty(Of String)
         Get
            Return DirectCast(Me.Properties("ProgrammerName"), Braretix.Shared.Properties.GenericProperty(Of String))
         End Get
      End Property

      ''' <summary>
      ''' Defaults to -1. It is the catalogue lookup key after loading, and, together with
      ''' ModuleNumber, identifies an existing module in InsertIntoProject.
      ''' </summary>
      <Browsable(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      <DefaultValue(-1)> _
      Public ReadOnly Property ModuleIdentifier As Braretix.Shared.Properties.GenericProperty(Of Integer)
         Get
            Return DirectCast(Me.Properties("ModuleIdentifier"), Braretix.Shared.Properties.GenericProperty(Of Integer))
         End Get
      End Property

      ''' <summary>
      ''' Neither serialized nor written to XML. Its value comes from GetFormattedOutputType on each
      ''' read and is reported under the label Type.
      ''' </summary>
      <Browsable(False)> _
      <Braretix.Shared.Properties.SerializableProperty(False)> _
      <Braretix.Shared.Properties.XmlVisible(False)> _
      <Braretix.Shared.Properties.Reportable(True, "Type")> _
      Public ReadOnly Property ReportableType As Braretix.Shared.Properties.CustomGenericProperty(Of String)
         Get
            Return DirectCast(Me.Properties("ReportableType"), Braretix.Shared.Properties.CustomGenericProperty(Of String))
         End Get
      End Property

      ''' <summary>
      ''' Nothing until ConfigureProperties has run, including after binary deserialization.
      ''' </summary>
      <Browsable(False)> _
      Public ReadOnly Property SunblindOutputInfo As SunblindOutputInfo
         Get
            Return m_SunblindOutputInfo
         End Get
      End Property

      ''' <summary>
      ''' True for both SMI variants, SunblindSMI230V and SunblindSMI12_24V, and False for every
      ''' other output type.
      ''' </summary>
      Public ReadOnly Property IsOutputTypeSMI As Boolean
         Get
            Return OutputType.Value = LightAndSunblindOutputType.SunblindSMI230V OrElse OutputType.Value = LightAndSunblindOutputType.SunblindSMI12_24V
         End Get
      End Property

#End Region

#Region "Constructors"

      ''' <summary>
      ''' The index given here is the base from which the child output-object indexes are computed.
      ''' </summary>
      Public Sub New(index As Integer)
         MyBase.New(index)
      End Sub

      ''' <summary>
      ''' Used by binary deserialization; NonSerialized fields start at their defaults.
      ''' </summary>
      Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)
      End Sub

#End Region

#Region "IConfigurableResource"

      ''' <summary>
      ''' Reapplies catalogue settings after load: it looks up the module by ModuleIdentifier, then
      ''' that module's sunblind output by ProgrammerName, and configures and saves when both are
      ''' found. Without a ResourceManager, module or matching output, the stored values stay as
      ''' loaded. The base handler runs in every case through the Finally block.
      ''' </summary>
      Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
         Try
            If Me.ResourceManager Is Nothing Then
               Exit Sub
            End If

            m_ManualChange = True

            Dim lightSunblindModule = LightAndSunblindModuleManager.GetLightAndSunblindModule(ModuleIdentifier.Value)
            If lightSunblindModule Is Nothing Then
               Return
            End If

            ' SingleOrDefault throws if two outputs of the module share the name ignoring case.
            ' That exception propagates after the Finally block has run.
            Dim outputInfo = lightSunblindModule.SunblindOutputs.SingleOrDefault(Function(info) info.Name.Equals(ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase))
            If outputInfo Is Nothing Then
               Exit Sub
            End If

            ' ConfigureProperties reads ResourceManager.Project, which is why the ResourceManager
            ' check comes first.
            ConfigureProperties(outputInfo)

            Save()
         Finally
            m_ManualChange = False
            MyBase.OnDeserializationProcessCompleted(context)
         End Try
      End Sub

      ''' <summary>
      ''' Registers every entry the typed getters read. The base entries are created first, so
      ''' ObjectDescription already exists for the insert below.
      ''' </summary>
      Protected Overrides Sub InitializeProperties()
         MyBase.InitializeProperties()

         ' Inserted rather than appended, so ObjectName sits immediately before ObjectDescription
         ' in the collection.
         Me.Properties.Insert(Me.Properties.IndexOf(Me.ObjectDescription), New Braretix.Shared.Properties.ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))

         Me.Properties.Add(New Braretix.Shared.Properties.GenericProperty(Of Integer)(Me, "ModuleNumber"))
         Me.Properties.Add(New Braretix.Shared.Properties.GenericProperty(Of Integer)(Me, "OutputNumber"))
         Me.Properties.Add(New Braretix.Shared.Properties.GenericProperty(Of LightAndSunblindOutputType)(Me, "OutputType"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "TranslationTime"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "TranslationMinPosition"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "TranslationMaxPosition"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "TranslationDefaultAction"))
         Me.Properties.Add(New Braretix.Shared.Properties.GenericProperty(Of Boolean)(Me, "TranslationReverseAction"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "RotationTime"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "RotationRealMinPosition"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "RotationRealMaxPosition"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "RotationMinPosition"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "RotationMaxPosition"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "RotationDefaultAction"))
         Me.Properties.Add(New Braretix.Shared.Properties.GenericProperty(Of Boolean)(Me, "RotationReverseAction"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "RotationSteps"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "RotationStepDelay"))
         Me.Properties.Add(New Braretix.Shared.Properties.GenericProperty(Of Single)(Me, "RotationRatio"))
         Me.Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "BootDelay"))
         Me.Properties.Add(New Braretix.Shared.Properties.GenericProperty(Of Integer)(Me, "ModuleIdentifier"))
         Me.Properties.Add(New Braretix.Shared.Properties.GenericProperty(Of Integer)(Me, "TypeId"))
         Me.Properties.Add(New Braretix.Shared.Properties.GenericProperty(Of String)(Me, "ProgrammerName"))
         ' ReportableType stores no value of its own; GetFormattedOutputType supplies it.
         Me.Properties.Add(New Braretix.Shared.Properties.CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedOutputType))

         ' Resetting ObjectName yields an empty string.
         Me.ObjectName.PropertyResetValue = String.Empty

         Me.Save()
      End Sub

      ''' <summary>
      ''' Runs base setup first, then requests both children with autoCreate set. An existing child
      ''' is reused and only a missing one is created, so repeated setup makes no duplicates.
      ''' </summary>
      Protected Overrides Sub InternalSetupResource()
         MyBase.InternalSetupResource()

         ' Ensure there is always a rotation and translation resource created.
         Me.GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Rotation, True)
         Me.GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Translation, True)
      End Sub

      Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
         MyBase.OnResourcePropertyChanged(e)

         ' Only a change to ObjectName made outside deserialization goes on to rename the
         ' children.
         If Not e.Property Is ObjectName OrElse e.Property IsNot ObjectName OrElse Me.InDeserializationProcess Then
            Exit Sub
         End If

         ' Update the bacnet name of output objects: replace the sunblind object prefix with current sunblind object name
         For Each objectType In {BacnetIPSunblindOutputObjectType.Rotation, BacnetIPSunblindOutputObjectType.Translation}
            Dim resource = Me.GetOutputObjectResource(objectType, True)
            If resource IsNot Nothing AndAlso resource.ObjectName.Value.StartsWith(CStr(e.OldValue)) Then
               resource.ObjectName.Value = ObjectName.Value + resource.ObjectName.Value.Remove(0, CStr(e.OldValue).Length)
            End If
         Next
      End Sub

#End Region

      ''' <summary>
      ''' Returns the first child, reached through a source relation, whose OutputObjectType equals
      ''' type. If none exists and autoCreate is set, it creates an inactive resource at Index plus
      ''' the type offset and names it after this resource's default display name and the type's
      ''' enum description. It then links the child with single ownership and saves it. Otherwise it
      ''' returns Nothing.
      ''' </summary>
      Public Function GetOutputObjectResource(type As BacnetIPSunblindOutputObjectType, autoCreate As Boolean) As BacnetIPSunblindOutputObjectResource
         For Each r In Me.GetRelationsAsSource(GetType(BacnetIPSunblindOutputObjectResource))
            Dim resource = DirectCast(r.ToResource, BacnetIPSunblindOutputObjectResource)
            If resource.OutputObjectType.Value = type Then
               Return resource
            End If
         Next

         If autoCreate Then
            Dim resourceIndex = Me.Index + GetSunblindOutputObjectOffset(type)
            ' Requires ResourceManager to be set. The index uses the same formula that
            ' UpdateResourceIndexes applies when this resource moves.
            Dim newResource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(BacnetIPSunblindOutputObjectResource), resourceIndex), BacnetIPSunblindOutputObjectResource)
            newResource.ObjectName.Value = Me.GetDefaultNameToDisplay() + " " + EnumTools.GetEnumMemberDescription(GetType(BacnetIPSunblindOutputObjectType), type)
            newResource.OutputObjectType.Value = type

            Me.ResourceManager.AddRelation(Me, newResource, ResourceRelationshipType.SingleOwnership)
            newResource.Save()

            Return newResource
         End If

         Return Nothing
      End Function

#Region "Helper methods"

      ''' <summary>
      ''' Maps an output-object type to a multiple of ModuleIndexOffset, starting at one multiple so
      ''' no child shares this resource's own index. A member with value 0 gives 10 and value 1
      ''' gives 20, so with Index 5 the children sit at 15 and 25.
      ''' </summary>
      Public Function GetSunblindOutputObjectOffset(outputObjectType As BacnetIPSunblindOutputObjectType) As Integer
         Return (CInt(outputObjectType) + 1) * ModuleIndexOffset
      End Function
      ''' <summary>
      ''' Stores the catalogue entry and applies its property set through the shared light and
      ''' sunblind helper. It then converts units to the project's measurement system, so
      ''' ResourceManager and its Project must be set.
      ''' </summary>
      Public Sub ConfigureProperties(sunblindOutputInfo As SunblindOutputInfo)
         m_SunblindOutputInfo = sunblindOutputInfo
         BacnetIPLightAndSunblindResourceHelper.ConfigureProperties(Me, sunblindOutputInfo.SunblindOutputProperties)
         ChangeMeasurementSystem(ResourceManager.Project.MeasurementSystem)
      End Sub

      ''' <summary>
      ''' The owning module is the source of the first relation in which a module resource targets
      ''' this output; Nothing when no such relation exists.
      ''' </summary>
      Public Function GetModuleResource() As BacnetIPLightAndSunblindModuleResource
         Dim relationshipWithModule = Me.GetRelationsAsTarget(GetType(BacnetIPLightAndSunblindModuleResource)).FirstOrDefault()
         If relationshipWithModule IsNot Nothing Then
            Return DirectCast(relationshipWithModule.FromResource, BacnetIPLightAndSunblindModuleResource)
         End If

         Return Nothing
      End Function

      ''' <summary>
      ''' Empty string when no module owns this output.
      ''' </summary>
      Public Function GetModuleNameToDisplay() As String
         Dim resource = Me.GetModuleResource()
         If resource IsNot Nothing Then
            Return resource.Name
         End If

         Return String.Empty
      End Function

      ''' <summary>
      ''' One-based number from the owning module's Index, e.g. Index 2 gives 3; 0 when no module
      ''' owns this output.
      ''' </summary>
      Public Function GetModuleNumber() As Integer
         Dim resource = Me.GetModuleResource()
         If resource IsNot Nothing Then
            Return resource.Index + 1
         End If

         Return 0
      End Function

      ''' <summary>
      ''' Looks in prj for a module whose ModuleIdentifier and Number equal this resource's
      ''' ModuleIdentifier and ModuleNumber, creating one when none matches. It then looks for that
      ''' module's output with the same ProgrammerName. The output is overwritten from this resource
      ''' only when overrideConfiguration is set or the placeholder helper reports it as
      ''' snippet-created. The result carries the output, possibly Nothing, and whether it was
      ''' configured.
      ''' </summary>
      Public Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
         ' Lets look if the module is already added
         Dim module_resource As BacnetIPLightAndSunblindModuleResource = Nothing
         Dim modules = prj.ResourceManager.GetResources(GetType(BacnetIPLightAndSunblindModuleResource), True)
         For Each bacnet_module In modules
            Dim typed_module = DirectCast(bacnet_module, BacnetIPLightAndSunblindModuleResource)
            If typed_module.ModuleIdentifier.Value = ModuleIdentifier.Value AndAlso typed_module.Number.Value = Me.ModuleNumber.Value Then
               module_resource = typed_module
               Exit For
            End If
         Next

         Dim sunblindOutput As BacnetIPSunblindOutputResource = Nothing
         Dim bacnetModule As BacnetIPLightAndSunblindModuleResource = Nothing

         ' If module is not already used lets create it
         If module_resource Is Nothing Then
            ' A freshly created module is registered with AddResourceInfo before its identifier
            ' and number are set and saved.
            bacnetModule = DirectCast(prj.ResourceManager.CreateNextResource(GetType(BacnetIPLightAndSunblindModuleResource), Nothing, "", True), BacnetIPLightAndSunblindModuleResource)
            prj.ResourceManager.AddResourceInfo(bacnetModule)
            bacnetModule.ModuleIdentifier.Value = Me.ModuleIdentifier.Value ' first because number property bind
            bacnetModule.Number.Value = Me.ModuleNumber.Value
            bacnetModule.Save()

            ' Get the output that may also be associated to a snippet
            sunblindOutput = FindSunblindOutputFromModule(bacnetModule)

            ' If module module is already used lets get the output index with same programmer name
         Else
            ' Get the output that may also be associated to a snippet
            sunblindOutput = FindSunblindOutputFromModule(module_resource)

         End If

         ' Stays False when no output matches the programmer name, or when the match is neither
         ' snippet-created nor covered by overrideConfiguration.
         Dim output_configured As Boolean = False
         ' Configure the output
         If sunblindOutput IsNot Nothing Then
            ' Proceed only if a snippet created resource or overriding forced
            If overrideConfiguration OrElse placeHolderInsertHelper.IsSnippetCreatedResource(sunblindOutput) Then
               ' Dispose of any existing incomming binding for this resource since it should be either replace or removed
               Braretix.Shared.Properties.ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(sunblindOutput, True)
               ' Writes this resource's configuration onto the output found in the target project.
               Me.CopyTo(sunblindOutput)
               output_configured = True
            End If
         End If

         Return New CustomProjectResourceInsertionResult(sunblindOutput, output_configured)
      End Function

      ''' <summary>
      ''' Scans the module's output relations in order and returns the first output whose
      ''' ProgrammerName equals this one ignoring case, or Nothing.
      ''' </summary>
      Private Function FindSunblindOutputFromModule(lightSunblindModule As BacnetIPLightAndSunblindModuleResource) As BacnetIPSunblindOutputResource
         For Each relation In lightSunblindModule.GetRelationsAsSource(GetType(BacnetIPSunblindOutputResource))
            Dim output = CType(relation.ToResource, BacnetIPSunblindOutputResource)
            If String.Equals(output.ProgrammerName.Value, Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
               Return output
            End If
         Next

         Return Nothing
      End Function

      ''' <summary>
      ''' Reports the enum member description of the current OutputType rather than its raw value.
      ''' </summary>
      Private Function GetFormattedOutputType() As String
         Return EnumTools.GetEnumMemberDescription(OutputType.ValueType, OutputType.Value)
      End Function

      ''' <summary>
      ''' After the base update, moves each child output object so its index stays at this index
      ''' plus its type offset.
      ''' </summary>
      Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
         MyBase.OnIndexChanged(oldIndex, newIndex)

         UpdateResourceIndexes(newIndex)
      End Sub

      Private Sub UpdateResourceIndexes(newIndex As Integer)
         For Each relation In Me.GetRelationsAsSource()
            If TypeOf relation.ToResource Is BacnetIPSunblindOutputObjectResource Then
               ' Example: moving to index 40 puts a child with offset 10 at 50 and one with offset
               ' 20 at 60. Relations to other resource types are left alone.
               Me.ResourceManager.ChangeResourceIndex(
                  relation.ToResource,
                  newIndex + Me.GetSunblindOutputObjectOffset(DirectCast(relation.ToResource, BacnetIPSunblindOutputObjectResource).OutputObjectType.Value)
               )
            End If
         Next
      End Sub

#End Region

   End Class

End Namespace
