' Defines two BACnet resources: a SmartVue display resource and a timer resource. The SmartVue
' resource keeps a live scene manager and a list of register bindings in memory, and stores both
' as two UTF-8 XML string properties. InternalSave writes them to the XML properties, while
' deserialization, Cancel and outside property changes rebuild them from the XML.
' GetConfigurationData compiles the scene manager, refills the binary collections from the
' compiler output and adds a CRC computed over the rest of the image. The timer resource only
' holds a direction and a time base, each with a default.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet

#Region "Resource"
  ''' <summary>
  ''' Bacnet Version of the SmartVueResource
  ''' </summary>
  ''' <remarks></remarks>
  <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed), [Serializable],
   ResourceConfigurationInfo("SmartVueCommon")>
  Public Class SmartVueResource
    Inherits BacnetResource
    Implements ISmartVueSceneConfigurationResource

#Region " Fields "

    ''' <summary>
    ''' Declared WithEvents so that SceneManagerRegisterRemoved receives RegisterRemoved. It is not
    ''' serialized directly; every reload replaces it with a new object built from ManagerXml.
    ''' </summary>
    <NonSerialized>
    Private WithEvents m_SceneManager As SmartVueSceneManager

    ''' <summary>
    ''' Kept in step with BindingsXml: InternalSave writes it out, and deserialization, Cancel and
    ''' outside changes to the XML replace it.
    ''' </summary>
    <NonSerialized>
    Private m_RegisterBindings As New List(Of SmartVueBindingInfo)

    ''' <summary>
    ''' True only while InternalSave writes the XML properties, so OnResourcePropertyChanged does
    ''' not reload the manager and bindings from XML this object has just produced.
    ''' </summary>
    <NonSerialized>
    Private m_ManualChange As Boolean

    ''' <summary>
    ''' Set by SceneManagerRegisterRemoved, consumed and cleared by InternalSave, and cleared
    ''' without effect by Cancel.
    ''' </summary>
    <NonSerialized>
    Private m_StandardRegistersRemoved As Boolean

#End Region
#Region " Properties "

#Region " Public "


    ''' <summary>
    ''' Reloads assign a new instance, so a caller that keeps this reference still holds the old
    ''' manager after Cancel, deserialization or an outside change to ManagerXml.
    ''' </summary>
    Public ReadOnly Property SceneManager As SmartVueSceneManager
      Get
        Return m_SceneManager
      End Get
    End Property

    Public ReadOnly Property Scenes As SmartVueSceneParametersCollection
      Get
        ' Filled only by GetConfigurationData from the compiler output, and excluded from
        ' serialization in InitializeProperties.
        Return Properties(NameOf(Scenes))
      End Get
    End Property

    Public ReadOnly Property Strings As StringPropertyCollection
      Get
        Return Properties(NameOf(Strings))
      End Get
    End Property

    Public ReadOnly Property DefaultRegisterTypes As SmartVueRegisterParametersCollection
      Get
        Return Properties(NameOf(DefaultRegisterTypes))
      End Get
    End Property

    Public ReadOnly Property StandardRegisterTypes As SmartVueRegisterParametersCollection
      Get
        Return Properties(NameOf(StandardRegisterTypes))
      End Get
    End Property

    Public ReadOnly Property SharedRegisterTypes As SmartVueRegisterParametersCollection
      Get
        Return Properties(NameOf(SharedRegisterTypes))
      End Get
    End Property

    Public ReadOnly Property ConstantRegisterTypes As SmartVueRegisterParametersCollection
      Get
        Return Properties(NameOf(ConstantRegisterTypes))
      End Get
    End Property

    Public ReadOnly Property UnusedRegisterTypes As SmartVueRegisterParametersCollection
      Get
        Return Properties(NameOf(UnusedRegisterTypes))
      End Get
    End Property

    Public ReadOnly Property CRC As ScalarProperty
      Get
        Return Properties(NameOf(CRC))
      End Get
    End Property

    ''' <summary>
    ''' Field 2 holds the time format and field 3 the date format, as read back through
    ''' GetTimeFormat and GetDateFormat. Field 4 is overwritten from the application configuration
    ''' on each GetConfigurationData.
    ''' </summary>
    Public ReadOnly Property GeneralOptions As ExtendedBitFieldProperty
      Get
        Return Properties(NameOf(GeneralOptions))
      End Get
    End Property

    ''' <summary>
    ''' Serialized form of SceneManager. It is kept out of the binary stream and written to a
    ''' separate XML file by SerializeProperty.
    ''' </summary>
    <[Shared].Properties.SearchableProperty(False)>
    Private ReadOnly Property ManagerXml As StringProperty
      Get
        Return Properties(NameOf(ManagerXml))
      End Get
    End Property

    <[Shared].Properties.SearchableProperty(False)>
    Private ReadOnly Property BindingsXml As StringProperty
      Get
        Return Properties(NameOf(BindingsXml))
      End Get
    End Property

    Public ReadOnly Property DateTimeFormat As EnumerationProperty(Of SmartVueDateTimeFormat)
      Get
        Return Properties(NameOf(DateTimeFormat))
      End Get
    End Property

    Public ReadOnly Property SceneTimeout As ScalarProperty
      Get
        Return Properties(NameOf(SceneTimeout))
      End Get
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy, so callers' changes are what InternalSave cleans and
    ''' writes to BindingsXml.
    ''' </summary>
    Public ReadOnly Property RegisterBindings As List(Of SmartVueBindingInfo)
      Get
        Return m_RegisterBindings
      End Get
    End Property

#End Region

#End Region
#Region " Constructor "

    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Binary deserialization constructor. The non-serialized fields are rebuilt in
    ''' DeserializeProperty from the XML properties.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region
#Region " Initialization "

    Protected Overrides Sub InitializeProperties()
      Properties.Add(New ScalarProperty(Me, NameOf(CRC), ScalarPropertyType.UnsignedInteger16Bits))
      Properties.Add(New SmartVueSceneParametersCollection(Me, NameOf(Scenes), 0, 96))
      Properties.Add(New SmartVueRegisterParametersCollection(Me, NameOf(DefaultRegisterTypes), 0, 10))
      Properties.Add(New SmartVueRegisterParametersCollection(Me, NameOf(StandardRegisterTypes), 0, 30))
      Properties.Add(New SmartVueRegisterParametersCollection(Me, NameOf(SharedRegisterTypes), 0, 70))
      Properties.Add(New SmartVueRegisterParametersCollection(Me, NameOf(ConstantRegisterTypes), 0, 10))
      Properties.Add(New SmartVueRegisterParametersCollection(Me, NameOf(UnusedRegisterTypes), 0, 8))
      Properties.Add(New StringPropertyCollection(Me, NameOf(Strings), 0, 127, 16))
      Properties.Add(New ExtendedBitFieldProperty(Me, NameOf(GeneralOptions), New Integer() {4, 4, 1, 1, 4, 114}))
      Properties.Add(New StringProperty(Me, NameOf(ManagerXml)))
      Properties.Add(New StringProperty(Me, NameOf(BindingsXml)))
      Properties.Add(New EnumerationProperty(Of SmartVueDateTimeFormat)(Me, NameOf(DateTimeFormat), 1))
      Properties.Add(New ScalarProperty(Me, NameOf(SceneTimeout), ScalarPropertyType.UnsignedInteger16Bits))
      ' The compiled collections and the CRC are not serialized because GetConfigurationData
      ' regenerates them from the scene manager every time.
      CRC.CanBeSerialized = False
      Scenes.CanBeSerialized = False
      Strings.CanBeSerialized = False
      DefaultRegisterTypes.CanBeSerialized = False
      StandardRegisterTypes.CanBeSerialized = False
      SharedRegisterTypes.CanBeSerialized = False
      ConstantRegisterTypes.CanBeSerialized = False
      UnusedRegisterTypes.CanBeSerialized = False
      ' These properties are editor settings or XML state and stay out of the binary image sent to
      ' the device.
      ManagerXml.IncludeInBinaryStream = False
      ManagerXml.Encoding = CharacterEncoding.UTF8
      DateTimeFormat.IncludeInBinaryStream = False
      DateTimeFormat.Value = SmartVueDateTimeFormat.Time
      SceneTimeout.IncludeInBinaryStream = False
      SceneTimeout.Value = 5
      BindingsXml.Encoding = CharacterEncoding.UTF8
      BindingsXml.IncludeInBinaryStream = False
      ' Defaults for the time format (field 2) and the date format (field 3), matching the fields
      ' the obsolete-format migration writes.
      Me.GeneralOptions.Bits(2).Value = 1
      Me.GeneralOptions.Bits(3).Value = 1
      ' Default scenes are created and Save writes them to ManagerXml, so the XML and the object
      ' agree from the start. InternalSetupResource relies on these scenes to reach the first
      ' child of the first root scene.
      m_SceneManager = New BacnetSmartVueSceneManager
      m_SceneManager.CreateDefaultScenes()
      Save()
    End Sub

#End Region
#Region " Compilation "

    ''' <summary>
    ''' CompileSceneManager throws on fatal errors before any property is touched, so a failed
    ''' compilation leaves the collections as they were.
    ''' </summary>
    Public Overrides Function GetConfigurationData() As IResourceConfigurationData
      Dim compilationOutput = CompileSceneManager()
      Dim config = ConfigurationTools.GetSection(Of ConfigurationSection)()
      Me.GeneralOptions.Bits(4).Value = config.SmartVueMotionApplicationType

      ' Cleared before refilling so output from earlier compilations does not pile up.
      Scenes.Clear()
      Strings.Clear()
      ConstantRegisterTypes.Clear()
      DefaultRegisterTypes.Clear()
      SharedRegisterTypes.Clear()
      StandardRegisterTypes.Clear()

      ' The CType casts throw InvalidCastException if the compiler yields items of any other
      ' property type.
      For Each sceneInfo In compilationOutput.Scenes
        Scenes.Add(CType(sceneInfo, SmartVueSceneProperty))
      Next
      For Each sceneString In compilationOutput.Strings
        Strings.Add(CType(sceneString, StringProperty))
      Next
      For Each register In compilationOutput.ConstantRegisters
        ConstantRegisterTypes.Add(CType(register, SmartVueRegisterTypeProperty))
      Next
      For Each register In compilationOutput.DefaultRegisters
        DefaultRegisterTypes.Add(CType(register, SmartVueRegisterTypeProperty))
      Next
      For Each register In compilationOutput.SharedRegisters
        SharedRegisterTypes.Add(CType(register, SmartVueRegisterTypeProperty))
      Next
      For Each register In compilationOutput.StandardRegisters
        StandardRegisterTypes.Add(CType(register, SmartVueRegisterTypeProperty))
      Next

      ' Two passes: the image is first built without the CRC and hashed, then the CRC is stored
      ' and the image rebuilt with it. The CRC therefore covers every byte except its own.
      CRC.IncludeInBinaryStream = False
      Dim outputData = CType(MyBase.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData
      ' The CRC16 parameters are passed as they stand. The hash bytes come out big-endian and
      ' SetBinaryData reads them in the resource's configuration endianness.
      Using crcComputing As New CRC16(32773, 65535, 0, True, True)
        crcComputing.OutputEndianness = Endianness.BigEndian
        CRC.SetBinaryData(crcComputing.ComputeHash(outputData), ConfigurationEndianness, True)
        CRC.IncludeInBinaryStream = True
        ' The Return inside Using disposes the CRC object after the second image is built.
        Return MyBase.GetConfigurationData()
      End Using
    End Function

#End Region
#Region " Serialization "

    ''' <summary>
    ''' The two XML properties are wrapped in OuterableObject with a relative file path, so their
    ''' contents are stored in separate XML files. All other properties use the base serialization.
    ''' </summary>
    Protected Overrides Sub SerializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
      If prop Is ManagerXml Then
        info.AddValue(ManagerXml.Name, New OuterableObject("Config\Bacnet\ComSensors\CommonConfig.xml", ManagerXml.GetSerializedValue(String.Empty)))
      ElseIf prop Is BindingsXml Then
        info.AddValue(BindingsXml.Name, New OuterableObject("Config\Bacnet\ComSensors\CommonBindings.xml", BindingsXml.GetSerializedValue(String.Empty)))
      Else
        MyBase.SerializeProperty(prop, info)
      End If
    End Sub

    ''' <summary>
    ''' The base call runs first so Value holds the stored data. BindingsXml is resolved against the
    ''' current SceneManager, so correct bindings depend on ManagerXml having been processed before
    ''' it.
    ''' </summary>
    Protected Overrides Sub DeserializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
      MyBase.DeserializeProperty(prop, info)
      If prop Is ManagerXml Then
        m_SceneManager = BacnetSmartVueSceneManager.FromXml(ManagerXml.Value)
      ElseIf prop Is BindingsXml Then
        m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, SceneManager)
      ElseIf prop Is DateTimeFormat Then
        ' Migrates a stored DateTimeFormat member that is marked obsolete. The replacement string
        ' is split on "|", and its first entry becomes the new format. The second entry goes to
        ' field 2 if that format is Time, or to field 3 if it is Date. For example, "|1" loses its
        ' empty entry and gives only "1", which is used as the format. Non-numeric entries make
        ' Parse throw.
        Dim workaroundValues As String = Nothing
        If IsGlobalDateTimePropertyObsolete(CInt(DateTimeFormat.Value), workaroundValues) AndAlso Not String.IsNullOrEmpty(workaroundValues) Then
          Dim values = workaroundValues.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
          If values.Length > 0 Then
            DateTimeFormat.Value = CType(Integer.Parse(values(0)), SmartVueDateTimeFormat)
            DateTimeFormat.Save()
          End If
          If values.Length > 1 Then
            If DateTimeFormat.Value = SmartVueDateTimeFormat.Time Then
              Me.GeneralOptions.Bits(2).Value = Double.Parse(values(1))
              Me.GeneralOptions.Bits(2).Save()
            ElseIf DateTimeFormat.Value = SmartVueDateTimeFormat.Date Then
              Me.GeneralOptions.Bits(3).Value = Double.Parse(values(1))
              Me.GeneralOptions.Bits(3).Save()
            End If
          End If
        End If
      End If
    End Sub

#End Region
#Region " Save "

    ''' <summary>
    ''' The flag is set in a Try block so it is cleared even if the XML or clean-up helpers throw.
    ''' MyBase.InternalSave runs after it is cleared.
    ''' </summary>
    Protected Overrides Sub InternalSave()
      m_ManualChange = True
      Try
        If SceneManager IsNot Nothing Then
          ManagerXml.Value = SceneManager.SaveToXml()
        End If
        If RegisterBindings IsNot Nothing Then
          ' The bindings are cleaned against the ResourceManager before they are serialized, so
          ' the XML reflects the cleaned list.
          SmartVueBindingInfoObjectHelper.CleanRegisterBindingsInfo(RegisterBindings, ResourceManager)
          BindingsXml.Value = SmartVueBindingInfoObjectHelper.SaveRegisterBindingsToXml(RegisterBindings)
        End If

        ' Removing a standard register affects module bindings, so all module binding info is
        ' cleaned once per save and the flag is reset.
        If m_StandardRegistersRemoved Then
          SmartVueBindingInfoObjectHelper.CleanAllModuleRegisterBindingsInfo(Me)
          m_StandardRegistersRemoved = False
        End If
      Finally
        m_ManualChange = False
      End Try

      MyBase.InternalSave()
    End Sub

#End Region
#Region " Cancel "

    ''' <summary>
    ''' The base Cancel reverts the stored properties. The manager and bindings are then rebuilt
    ''' from the reverted XML, and each related module refreshes its own bindings.
    ''' </summary>
    Public Overrides Sub Cancel()
      MyBase.Cancel()
      m_SceneManager = BacnetSmartVueSceneManager.FromXml(ManagerXml.Value)
      m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, SceneManager)
      For Each moduleRelation In GetRelationsAsTarget()
        ' Every relation that targets this resource must come from a BacnetSmartVueModuleResource,
        ' or CType throws.
        CType((moduleRelation.FromResource), BacnetSmartVueModuleResource).UpdateRegisterBindings()
      Next
      m_StandardRegistersRemoved = False
    End Sub

#End Region
#Region " Others "

    ''' <summary>
    ''' Only for a new resource: if the first child of the first root scene displays space
    ''' temperature, its unit icon follows the project's measurement system. Save then writes the
    ''' change to ManagerXml. The indexing throws if there are no root scenes or the first has no
    ''' children.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      If IsNew Then
        Dim defaultIcon As SmartVueUnit
        If m_SceneManager.RootScenes(0).ChildrenScenes(0).SceneType = SmartVueSceneType.DisplaySpaceTemperature Then
          defaultIcon = CType(IIf(ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric, SmartVueUnitIcon.DegreesCelsius, SmartVueUnitIcon.DegreesFahrenheit), SmartVueUnit)
          m_SceneManager.RootScenes(0).ChildrenScenes(0).UnitIcon.Value = New SmartVueValueHolder(CType(defaultIcon, Integer))
          Save()
        End If
      End If

    End Sub

    ''' <summary>
    ''' Reacts only to changes made outside InternalSave, such as a revert of the XML values. A new
    ''' ManagerXml rebuilds both the manager and the bindings and refreshes the related modules,
    ''' while a new BindingsXml rebuilds only the bindings.
    ''' </summary>
    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
      MyBase.OnResourcePropertyChanged(e)
      If Not m_ManualChange Then
        If e.Property Is ManagerXml Then
          m_SceneManager = BacnetSmartVueSceneManager.FromXml(ManagerXml.Value)
          m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, SceneManager)
          For Each moduleRelation In GetRelationsAsTarget()
            CType((moduleRelation.FromResource), BacnetSmartVueModuleResource).UpdateRegisterBindings()
          Next
        ElseIf e.Property Is BindingsXml Then
          m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, SceneManager)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Rejects any non-BACnet platform, then compiles so that fatal errors surface as
    ''' InvalidConfigurationException before the base validation. The compiler output is discarded.
    ''' </summary>
    Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
      If Not TypeOf (platform) Is Platforms.Bacnet.BacnetPlatform Then
        Throw New InvalidConfigurationException("The SmartVue object used is not supported by the current device.")
      End If
      CompileSceneManager()
      MyBase.ValidateConfiguration(platform)
    End Sub

    ''' <summary>
    ''' Binding errors are added to the same output before the failure check, so they count toward
    ''' NumberOfFatalErrors. A count of 1 gives "1 error", and 3 gives "3 errors".
    ''' </summary>
    Private Function CompileSceneManager() As BacnetSmartVueCompilationOutput
      Dim output As SmartVueCompilationOutput = m_SceneManager.Compile(Me)
      CompileRegisterBindings(output)
      If output.CompilationFailed Then
        Throw New InvalidConfigurationException($"There are {output.NumberOfFatalErrors} error{CType(IIf(output.NumberOfFatalErrors = 1, String.Empty, "s"), String)} in the ComSensor which prevent the configuration from being sent to the device.")
      End If
      ' The cast requires the manager to have built its output as a
      ' BacnetSmartVueCompilationOutput, the type CreateCompilationOutput returns.
      Return CType(output, BacnetSmartVueCompilationOutput)
    End Function

    ''' <summary>
    ''' Iterates over a copy of the bindings, so calls made during the loop cannot break enumeration
    ''' of the live list. Null entries are skipped. A binding whose identifier no longer resolves to
    ''' a resource name raises a critical error, unless its identifier is UInteger.MaxValue.
    ''' </summary>
    Public Sub CompileRegisterBindings(ByVal output As SmartVueCompilationOutput)
      Dim registerBindings As New List(Of SmartVueBindingInfo)(m_RegisterBindings)
      For Each bindingInfo In registerBindings
        If bindingInfo IsNot Nothing Then
          bindingInfo.GetResourceFromObjectIdentifier(ResourceManager)
          If String.IsNullOrEmpty(bindingInfo.GetResourceNameFromObjectIdentifier(ResourceManager)) AndAlso bindingInfo.NumericObjectIdentifier.Value <> UInteger.MaxValue Then
            ' The internal object is no longer available 
            output.AddError("The BACnet object is no longer available.", Compilation.ErrorSeverity.Critical, bindingInfo.Register.Value)
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Resets the manager, clears this resource's and every related module's bindings, and restores
    ''' the default unit icon. Nothing is saved here, so the XML properties keep the old state until
    ''' Save.
    ''' </summary>
    Public Overrides Sub ResetConfiguration() Implements ISmartVueSceneConfigurationResource.ResetConfiguration
      m_SceneManager.ResetToDefault()
      m_RegisterBindings.Clear()
      For Each moduleRelation In GetRelationsAsTarget()
        CType((moduleRelation.FromResource), BacnetSmartVueModuleResource).RegisterBindings.Clear()
      Next
      Dim defaultIcon = CType(IIf(ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric, SmartVueUnitIcon.DegreesCelsius, SmartVueUnitIcon.DegreesFahrenheit), SmartVueUnit)
      m_SceneManager.RootScenes(0).ChildrenScenes(0).UnitIcon.Value = New SmartVueValueHolder(CType(defaultIcon, Integer))
    End Sub

    Private ReadOnly Property ISmartVueSceneConfigurationResource_SyncRoot As Object Implements ISmartVueSceneConfigurationResource.SyncRoot
      Get
        Return SyncRoot
      End Get
    End Property

    ''' <summary>
    ''' Returns the stored value as is, which may still be an obsolete member if no migration
    ''' applied.
    ''' </summary>
    Private Function ISmartVueSceneConfigurationResource_GetDateTimeFormat() As SmartVueDateTimeFormat Implements ISmartVueSceneConfigurationResource.GetDateTimeFormat
      Return CType(DateTimeFormat.Value, SmartVueDateTimeFormat)
    End Function

    Private Function ISmartVueSceneConfigurationResource_GetDateFormat() As SmartVueDateFormat Implements ISmartVueSceneConfigurationResource.GetDateFormat
      Return CType(Me.GeneralOptions.Bits(3).Value, SmartVueDateFormat)
    End Function

    Private Function ISmartVueSceneConfigurationResource_GetTimeFormat() As SmartVueTimeFormat Implements ISmartVueSceneConfigurationResource.GetTimeFormat
      Return CType(Me.GeneralOptions.Bits(2).Value, SmartVueTimeFormat)
    End Function

    ''' <summary>
    ''' Uses reflection on the enum field. An undefined value gives no name and returns False. An
    ''' obsolete member returns True even without a replacement attribute, and then workaroundValues
    ''' is left unchanged.
    ''' </summary>
    Public Function IsGlobalDateTimePropertyObsolete(ByVal memberValue As Integer, ByRef workaroundValues As String) As Boolean
      Dim enumValue = [Enum].GetName(GetType(SmartVueDateTimeFormat), memberValue)
      If String.IsNullOrEmpty(enumValue) Then
        Return False
      End If
      Dim info = GetType(SmartVueDateTimeFormat).GetField(enumValue)
      If info Is Nothing Then
        Return False
      ElseIf info.IsDefined(GetType(ObsoleteAttribute), False) Then
        If info.IsDefined(GetType(ObsoleteValueReplacementAttribute), False) Then
          Dim attribute = CType(info.GetCustomAttributes(GetType(ObsoleteValueReplacementAttribute), False)(0), ObsoleteValueReplacementAttribute)
          workaroundValues = CStr(attribute.ReplacementValue)
        End If
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Set the flag indicating that at least one standard register was removed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SceneManagerRegisterRemoved(ByVal sender As Object, ByVal e As SmartVueRegisterEventArgs) Handles m_SceneManager.RegisterRemoved
      ' Only removals from the standard register section matter, because only those need the
      ' module-wide binding clean-up in InternalSave.
      If e.Register.Section = SmartVueRegisterSection.StandardRegisters Then
        m_StandardRegistersRemoved = True
      End If
    End Sub

    ''' <summary>
    ''' Supplies the BACnet-specific output type that CompileSceneManager later casts to.
    ''' </summary>
    Public Function CreateCompilationOutput() As SmartVueCompilationOutput Implements ISmartVueSceneConfigurationResource.CreateCompilationOutput
      Return New BacnetSmartVueCompilationOutput
    End Function

    Private Function ISmartVueSceneConfigurationResource_GetModuleResourceType() As Type Implements ISmartVueSceneConfigurationResource.GetModuleResourceType
      Return GetType(BacnetSmartVueModuleResource)
    End Function

#End Region


  End Class

#End Region

#Region "Timer Advanced Resource"
  ''' <summary>
  ''' Configurable timer resource holding a count direction and a time base.
  ''' </summary>
  <Serializable(), Description("Timer"), IncludeInStatistics(True),
   DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic),
   ResourceConfigurationInfo("Timer")>
  Public Class BacnetTimerResource
    Inherits BacnetResource

#Region "Properties"

    ''' <summary>
    ''' Indicates if Timer is counting up or down
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Direction As EnumerationProperty(Of TimerDirection)
      Get
        Return Properties(NameOf(Direction))
      End Get
    End Property

    ''' <summary>
    ''' BASETIME is Count to elapse starting at CURRENT:
    ''' 0 = seconds, 1 = minutes, 2 = hours, 3 = days.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeBase As EnumerationProperty(Of TimerBaseTime)
      Get
        Return Properties(NameOf(TimeBase))
      End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Initialize all resource properties.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeProperties()
      ' Both enumerations are created with the same argument 1. The defaults are count up and
      ' seconds, and Save commits them as the initial stored state.
      Properties.Add(New EnumerationProperty(Of TimerDirection)(Me, NameOf(Direction), 1))
      Properties.Add(New EnumerationProperty(Of TimerBaseTime)(Me, NameOf(TimeBase), 1))
      'Set Default value and behaviors
      Direction.Value = TimerDirection.CountUp
      TimeBase.Value = TimerBaseTime.Seconds
      TimeBase.ResourceDrivenUserTrigger = True
      Save()
    End Sub

#End Region


  End Class

#End Region


End Namespace
