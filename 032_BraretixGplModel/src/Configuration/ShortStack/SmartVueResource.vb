Imports System.ComponentModel.Design
Imports System.Threading
Imports Braretix.Gpl.Info.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data
Imports Braretix.Shared.Serialization.Xml
Imports System.Runtime.Serialization

Namespace Configuration.ShortStack

    ''' <summary>
    ''' Implements the functionality required by a ShortStack-based SmartVue Resource
    ''' </summary>
    ''' <remarks>Described by the SmartVue Configuration Tool User's Manual Ver.1.1</remarks>
    <Serializable> _
    <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
    <ResourceConfigurationInfo("SmartVueCommon")> _
    Public Class SmartVueResource
        Inherits ShortStackResource
        Implements ISmartVueSceneConfigurationResource

#Region "Constants"

        ''' <summary>
        ''' Defines the maximum length of a string entity (bytes).
        ''' </summary>
        Public Const MaximumStringLength As Integer = 16

        ''' <summary>
        ''' Defines the maximum number of conditions allowed in a scene.
        ''' </summary>
        Public Const MaximumNumberOfConditions As Integer = 15

        ''' <summary>
        ''' Defines the maximum number of scenes allowed.
        ''' </summary>
        Public Const MaximumNumberOfScenes As Integer = 96

        ''' <summary>
        ''' Defines the maximum number of default registers.
        ''' </summary>
        Public Const MaximumNumberOfDefaultRegisters As Integer = 10

        ''' <summary>
        ''' Defines the maximum number of standard registers.
        ''' </summary>
        Public Const MaximumNumberOfStandardRegisters As Integer = 30

        ''' <summary>
        ''' Defines the maximum number of shared registers.
        ''' </summary>
        Public Const MaximumNumberOfSharedRegisters As Integer = 70

        ''' <summary>
        ''' Defines the maximum number of constant registers.
        ''' </summary>
        Public Const MaximumNumberOfConstantRegisters As Integer = 10

        ''' <summary>
        ''' Defines the presumed number of unused registers for compilation purpose.
        ''' </summary>
        ''' <remarks>This number of unused registers is expected by the device when sending its BiNS initialization string.</remarks>
        Public Const NumberOfUnusedRegisters As Integer = 8

        ''' <summary>
        ''' Defines the maximum number of strings allowed.
        ''' </summary>
        Public Const MaximumNumberOfStrings As Integer = 127

#End Region

#Region "Fields"

#Region "Strings"

        <NonSerialized> _
        Private Shared _EligibleSmartVueBindingResources As New List(Of Type)
        ''' <summary>
        ''' This is a read-only view over the list above, so it shows the types added by the shared
        ''' constructor.
        ''' </summary>
        <NonSerialized> _
        Private Shared _EligibleSmartVueBindingResourcesReadOnly As New ObjectModel.ReadOnlyCollection(Of Type)(_EligibleSmartVueBindingResources)

#End Region

#Region "Fields"

        ''' <summary>
        ''' Manager object used to manipulate scenes or get the compiled output.
        ''' </summary>
        <NonSerialized> _
        Private WithEvents m_SceneManager As SmartVueSceneManager

        ''' <summary>
        ''' Register Bindings collection owned by this resource
        ''' </summary>
        <NonSerialized> _
        Private m_RegisterBindings As New List(Of SmartVueBindingInfo)

        ''' <summary>
        ''' Indicates if we are changing a property manually, by calling Save()
        ''' </summary>
        <NonSerialized> _
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Indicates if at least one Standard Register Type was removed from the SceneManager.
        ''' (This is used to prevent any Module Resource Save() to zero some of the parameteres of RegisterBindingInfo when Non-removed register types will be compiled).
        ''' </summary>
        <NonSerialized> _
        Private m_StandardRegistersRemoved As Boolean

#End Region

#End Region

#Region "Properties"

        Public ReadOnly Property SceneManager As SmartVueSceneManager
            Get
                Return Me.m_SceneManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the Scene parameters property collection.
        ''' </summary>
        Public ReadOnly Property Scenes As SmartVueSceneParametersCollection
            Get
                ' The key must match the name given in InitializeProperties. The same holds for
                ' every property getter here.
                Return Me.Properties("Scenes")
            End Get
        End Property

        ''' <summary>
        ''' Gets the String property collection.
        ''' </summary>
        Public ReadOnly Property Strings As StringPropertyCollection
            Get
                Return Me.Properties("Strings")
            End Get
        End Property

        ''' <summary>
        ''' Gets the default register property collection.
        ''' </summary>
        Public ReadOnly Property DefaultRegisterTypes As SmartVueRegisterParametersCollection
            Get
                Return Me.Properties("DefaultRegisterTypes")
            End Get
        End Property

        ''' <summary>
        ''' Gets the standard register property collection.
        ''' </summary>
        Public ReadOnly Property StandardRegisterTypes As SmartVueRegisterParametersCollection
            Get
                Return Me.Properties("StandardRegisterTypes")
            End Get
        End Property

        ''' <summary>
        ''' Gets the shared register property collection.
        ''' </summary>
        Public ReadOnly Property SharedRegisterTypes As SmartVueRegisterParametersCollection
            Get
                Return Me.Properties("SharedRegisterTypes")
            End Get
        End Property

        ''' <summary>
        ''' Gets the constant register property collection.
        ''' </summary>
        Public ReadOnly Property ConstantRegisterTypes As SmartVueRegisterParametersCollection
            Get
                Return Me.Properties("ConstantRegisterTypes")
            End Get
        End Property

        ''' <summary>
        ''' Gets the unused register property collection.
        ''' </summary>
        Public ReadOnly Property UnusedRegisterTypes As SmartVueRegisterParametersCollection
            Get
                Return Me.Properties("UnusedRegisterTypes")
            End Get
        End Property

        ''' <summary>
        ''' Gets the Manager's CRC property.
        ''' </summary>
        Public ReadOnly Property CRC As ScalarProperty
            Get
                Return Me.Properties("CRC")
            End Get
        End Property

        ''' <summary>
        ''' Gets the General Options property.
        ''' </summary>
        Public ReadOnly Property GeneralOptions As ExtendedBitFieldProperty
            Get
                Return Me.Properties("GeneralOptions")
            End Get
        End Property

        ''' <summary>
        ''' Gets the XML string containing the serialized Manager object.
        ''' </summary>
        <SearchableProperty(False)> _
        Private ReadOnly Property ManagerXml As StringProperty
            Get
                Return Me.Properties("ManagerXml")
            End Get
        End Property

        ''' <summary>
        ''' Gets the XML string containing the serialized Binding object.
        ''' </summary>
        <SearchableProperty(False)> _
        Private ReadOnly Property BindingsXml As StringProperty
            Get
                Return Me.Properties("BindingsXml")
            End Get
        End Property

        ''' <summary>
        ''' Gets the selected Date Time format, valid for all Scenes from every Modules.
        ''' </summary>
        Public ReadOnly Property DateTimeFormat As EnumerationProperty(Of SmartVueDateTimeFormat)
            Get
                Return Me.Properties("DateTimeFormat")
            End Get
        End Property

        ''' <summary>
        ''' Gets the Scene timeout before reverting to the default Scene.
        ''' </summary>
        Public ReadOnly Property SceneTimeout As ScalarProperty
            Get
                Return Me.Properties("SceneTimeout")
            End Get
        End Property

        ''' <summary>
        ''' Contains all LonWorks Object references that are bound to ShortStack resource for its
        ''' Register Types being maped to them.
        ''' </summary>
        Public ReadOnly Property RegisterBindings As List(Of SmartVueBindingInfo)
            Get
                Return Me.m_RegisterBindings
            End Get
        End Property

        ''' <summary>
        ''' Get the list of LonWorks Resource Type
        ''' </summary>
        Public ReadOnly Property EligibleSmartVueBindingResources As ObjectModel.ReadOnlyCollection(Of Type)
            Get
                Return _EligibleSmartVueBindingResourcesReadOnly
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Main constructor. The index is meaningless and always set to 1.
        ''' </summary>
        Public Sub New(ByVal index As Integer)

            MyBase.New(index)

        End Sub

        ''' <summary>
        ''' Constructor used by .Net serialization framework.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

        End Sub

#End Region

#Region "Methods"

#Region "Shared Methods"

        ''' <summary>
        ''' Constructor made to initialize static read only members.
        ''' </summary>
        Shared Sub New()

            ' The shared constructor runs once, before the class is first used. By then both
            ' shared fields above have been initialized.
            RegisterEligibleSmartVueBindingResources()

        End Sub

#End Region

#Region "Overrides"

        Protected Overrides Sub InitializeProperties()

            ' Create the properties that make the individual parts of the configuration
            Me.Properties.Add(New ScalarProperty(Me, "CRC", ScalarPropertyType.UnsignedInteger16Bits))
            Me.Properties.Add(New SmartVueSceneParametersCollection(Me, "Scenes", 0, MaximumNumberOfScenes))
            Me.Properties.Add(New SmartVueRegisterParametersCollection(Me, "DefaultRegisterTypes", 0, MaximumNumberOfDefaultRegisters))
            Me.Properties.Add(New SmartVueRegisterParametersCollection(Me, "StandardRegisterTypes", 0, MaximumNumberOfStandardRegisters))
            Me.Properties.Add(New SmartVueRegisterParametersCollection(Me, "SharedRegisterTypes", 0, MaximumNumberOfSharedRegisters))
            Me.Properties.Add(New SmartVueRegisterParametersCollection(Me, "ConstantRegisterTypes", 0, MaximumNumberOfConstantRegisters))
            Me.Properties.Add(New SmartVueRegisterParametersCollection(Me, "UnusedRegisterTypes", 0, NumberOfUnusedRegisters))
            Me.Properties.Add(New StringPropertyCollection(Me, "Strings", 0, MaximumNumberOfStrings, MaximumStringLength))
            ' Six fields whose widths add up to 4+4+1+1+4+114 = 128 bits (16 bytes). Index 2 and 3
            ' are the 1-bit fields read back as time and date format, and index 4 is the 4-bit
            ' field filled from the motion application type.
            Me.Properties.Add(New ExtendedBitFieldProperty(Me, "GeneralOptions", New Integer() {4, 4, 1, 1, 4, 114}))
            Me.Properties.Add(New StringProperty(Me, "ManagerXml"))
            Me.Properties.Add(New StringProperty(Me, "BindingsXml"))
            Me.Properties.Add(New EnumerationProperty(Of SmartVueDateTimeFormat)(Me, "DateTimeFormat", 1))
            Me.Properties.Add(New ScalarProperty(Me, "SceneTimeout", ScalarPropertyType.UnsignedInteger16Bits))

            ' Don't serialize these properties
            Me.CRC.CanBeSerialized = False
            ' These collections are filled only from the compiled output when data is sent. The
            ' scene and register setup persists through ManagerXml and BindingsXml instead.
            Me.Scenes.CanBeSerialized = False
            Me.Strings.CanBeSerialized = False
            Me.DefaultRegisterTypes.CanBeSerialized = False
            Me.StandardRegisterTypes.CanBeSerialized = False
            Me.SharedRegisterTypes.CanBeSerialized = False
            Me.ConstantRegisterTypes.CanBeSerialized = False
            Me.UnusedRegisterTypes.CanBeSerialized = False

            'Don't serialize this properties, no need to print ManagerXml containing the compiled configuration
            Me.ManagerXml.IncludeInBinaryStream = False
            Me.ManagerXml.Encoding = CharacterEncoding.UTF8

            ' Don't serialize this property, it is for information purpose only
            Me.DateTimeFormat.IncludeInBinaryStream = False
            ' This default is kept on the resource only and is not sent to the device.
            Me.DateTimeFormat.Value = SmartVueDateTimeFormat.Time

            ' Don't serialize this property, use for information purpose only
            Me.SceneTimeout.IncludeInBinaryStream = False
            ' This default is kept on the resource only and is not sent to the device.
            Me.SceneTimeout.Value = 5

            'Don't serialize this properties, no need to print BindingsXml containing the current configuration
            Me.BindingsXml.Encoding = CharacterEncoding.UTF8
            Me.BindingsXml.IncludeInBinaryStream = False

            ' Both 1-bit format fields start at 1 for a new resource.
            Me.GeneralOptions.Bits(2).Value = 1
            Me.GeneralOptions.Bits(3).Value = 1
            ' The default scenes must exist before Save, so that the first ManagerXml already
            ' describes them.
            Me.m_SceneManager = New SmartVueSceneManager()
            Me.m_SceneManager.CreateDefaultScenes()

            ' Save regenerates ManagerXml and BindingsXml from the objects created above.
            Me.Save()

        End Sub

        Public Overrides Function GetConfigurationData() As IResourceConfigurationData

            Dim configData As IResourceConfigurationData

            'Compile the configuration to check for fatal errors
            Dim compiled As ShortStackSmartVueCompilationOutput = Me.CompileSceneManager()

            'Update Interface Setting
            Dim configurationSection = ConfigurationTools.GetSection(Of Common.ConfigurationSection)()
            ' This is taken from the application's configuration section each time data is built,
            ' so the value sent follows the current settings, not the saved one.
            Me.GeneralOptions.Bits(4).Value = configurationSection.SmartVueMotionApplicationType

            ' Reset all properties from previous compilation. It is ok to do this here because this
            ' can only happen when sending the resource to the device. At this point, we don't care if
            ' this status is changed because the configuration is no longer in compiled state.
            Me.Scenes.Clear()
            Me.Strings.Clear()
            Me.ConstantRegisterTypes.Clear()
            Me.DefaultRegisterTypes.Clear()
            Me.SharedRegisterTypes.Clear()
            Me.StandardRegisterTypes.Clear()

            ' Create the Scene parameter objects, although these are now part of the managers
            For Each Scene In compiled.Scenes

                Me.Scenes.Add(Scene)

            Next

            For Each sharedString In compiled.Strings

                Me.Strings.Add(sharedString)

            Next

            For Each constantRegister In compiled.ConstantRegisters

                Me.ConstantRegisterTypes.Add(constantRegister)

            Next

            For Each defaultRegister In compiled.DefaultRegisters

                Me.DefaultRegisterTypes.Add(defaultRegister)

            Next

            For Each sharedRegister In compiled.SharedRegisters

                Me.SharedRegisterTypes.Add(sharedRegister)

            Next

            For Each standardRegister In compiled.StandardRegisters

                Me.StandardRegisterTypes.Add(standardRegister)

            Next

            ' The CRC is left out of the stream while the hash is computed, so the checksum covers
            ' every other included property but never itself. It must be turned back on only after
            ' its value is set, or the second stream would carry a stale CRC.
            Me.CRC.IncludeInBinaryStream = False

            ' Get the binary data of the entire resource
            Dim binaryData As Byte() = DirectCast(MyBase.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData

            ' Calculate the CRC associated with everything that composes this configuration
            Using crcAlgorithm As New CRC16(&H8005US, &HFFFFUS, 0US, True, True)
                crcAlgorithm.OutputEndianness = CType(0, Endianness)

                ' Set the value of the CRC as computed for the rest of the configuration
                Me.CRC.SetBinaryData(crcAlgorithm.ComputeHash(binaryData), ConfigurationEndianness, True)
                Me.CRC.IncludeInBinaryStream = True

                ' Get the binary data of complete resource (with the CRC) now
                configData = MyBase.GetConfigurationData()
            End Using
            Return configData

        End Function

        Protected Overrides Sub SerializeProperty(prop As ObjectProperty, info As SerializationInfo)
            If prop Is Me.ManagerXml Then
                ' The XML is wrapped in an OuterableObject with a fixed relative path. Each XML
                ' property uses its own path.
                info.AddValue(Me.ManagerXml.Name, New OuterableObject("Config\ShortStack\ComSensors\CommonConfig.xml", Me.ManagerXml.GetSerializedValue(String.Empty)))
            ElseIf prop Is Me.BindingsXml Then
                info.AddValue(Me.BindingsXml.Name, New OuterableObject("Config\ShortStack\ComSensors\CommonBindings.xml", Me.BindingsXml.GetSerializedValue(String.Empty)))
            Else
                MyBase.SerializeProperty(prop, info)
            End If
        End Sub

        Protected Overrides Sub DeserializeProperty(ByVal prop As Braretix.Shared.Properties.ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)
            ' Deserialize the properties
            MyBase.DeserializeProperty(prop, info)

            ' Check if we just got the manager XML.
            If prop Is Me.ManagerXml Then
                ' Needs to create a new Manager XML, parse that one
                Me.m_SceneManager = SmartVueSceneManager.FromXml(Me.ManagerXml.Value)
            ElseIf prop Is Me.BindingsXml Then
                ' The bindings are loaded against whatever scene manager is current at this
                ' moment. The result therefore depends on ManagerXml having been handled before
                ' BindingsXml.
                Me.m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(Me.BindingsXml.Value, Me.SceneManager)
            ElseIf prop Is Me.DateTimeFormat Then
                Dim values As String = Nothing
                ' Only an obsolete format that carries a replacement is migrated. The replacement
                ' text is split on "|": the first entry becomes the new DateTimeFormat, and the
                ' second, if present, goes to the 1-bit time field (Time) or date field (Date).
                ' Either entry fails to parse if it is not numeric.
                If IsGlobalDateTimePropertyObsolete(Me.DateTimeFormat.Value, values) AndAlso Not String.IsNullOrEmpty(values) Then
                    Dim valuesArray As String() = values.Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
                    If valuesArray.Length > 0 Then
                        Me.DateTimeFormat.Value = Integer.Parse(valuesArray(0))
                        Me.DateTimeFormat.Save()
                    End If
                    If valuesArray.Length > 1 Then
                        If Me.DateTimeFormat.Value = SmartVueDateTimeFormat.Time Then
                            Me.GeneralOptions.Bits(2).Value = Double.Parse(valuesArray(1))
                            Me.GeneralOptions.Bits(2).Save()
                        ElseIf Me.DateTimeFormat.Value = SmartVueDateTimeFormat.Date Then
                            Me.GeneralOptions.Bits(3).Value = Double.Parse(valuesArray(1))
                            Me.GeneralOptions.Bits(3).Save()
                        End If
                    End If
                End If
            End If
        End Sub

        Protected Overrides Sub InternalSave()

            'Indicates we are changing properties manually.
            Me.m_ManualChange = True
            Try

                'Do this step only if manager object has been defined
                If Me.SceneManager IsNot Nothing Then

                    ' Before we save, the manager XML must be regenerated every time.
                    Me.ManagerXml.Value = SceneManager.SaveToXml()

                End If

                'Do this step only if repetory of bindings is not nothing
                If Me.RegisterBindings IsNot Nothing Then

                    'Clean Invalid Binding from RegisterBindings before Saving them in BindingsXml
                    SmartVueBindingInfoObjectHelper.CleanRegisterBindingsInfo(Me.RegisterBindings, Me.ResourceManager)

                    'Save Bindings in BindingsXml
                    Me.BindingsXml.Value = SmartVueBindingInfoObjectHelper.SaveRegisterBindingsToXml(Me.RegisterBindings)

                End If

                ' Module binding cleanup runs only when a standard register was removed since the
                ' last save or cancel. The flag is set by SceneManagerRegisterRemoved and cleared
                ' only after the cleanup has run.
                If m_StandardRegistersRemoved Then

                    'Cleanup shared memory of all Bindings of standard register types, once at Save time.
                    SmartVueBindingInfoObjectHelper.CleanAllModuleRegisterBindingsInfo(Me)

                    'Reset flag
                    m_StandardRegistersRemoved = False

                End If

            Finally

                Me.m_ManualChange = False

            End Try

            'Serialize everything 
            MyBase.InternalSave()

        End Sub

        Public Overrides Sub Cancel()
            ' The base cancel must run first so that ManagerXml and BindingsXml hold the restored
            ' values before the objects are rebuilt from them. The scene manager is rebuilt before
            ' the bindings because loading the bindings uses it.
            MyBase.Cancel()
            Me.m_SceneManager = SmartVueSceneManager.FromXml(Me.ManagerXml.Value)
            Me.m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(Me.BindingsXml.Value, Me.SceneManager)

            'Update all registerbindings of modules, when a module is "added+removed" in the project explorer in the project properties,
            'reference of some register bindings are removed (cause they are global objects in the device). 
            For Each rel As ResourceRelationship In Me.GetRelationsAsTarget

                ' Every relation that targets this resource is cast to
                ' ShortStackSmartVueModuleResource. Any other source type throws
                ' InvalidCastException.
                CType(rel.FromResource, ShortStackSmartVueModuleResource).UpdateRegisterBindings()

            Next

            ' Removals made before the cancel are discarded, so no module cleanup is left pending.
            m_StandardRegistersRemoved = False

        End Sub

        Protected Overrides Sub InternalSetupResource()

            MyBase.InternalSetupResource()

            'If no scene was loaded, create some
            If (Me.IsNew AndAlso Me.m_SceneManager.RootScenes(0).ChildrenScenes(0).SceneType = Common.SmartVueSceneType.DisplaySpaceTemperature) Then

                'Set the default unit for the space temperature considering the project measurement system
                Dim defaultSpaceTemperatureUnit As SmartVueUnit = CType(IIf(Me.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric, SmartVueUnitIcon.DegreesCelsius, SmartVueUnitIcon.DegreesFahrenheit), SmartVueUnit)
                Me.m_SceneManager.RootScenes(0).ChildrenScenes(0).UnitIcon.Value = New SmartVueValueHolder(defaultSpaceTemperatureUnit)

                ' Saving writes the chosen unit into ManagerXml.
                Me.Save()

            End If

        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)

            MyBase.OnResourcePropertyChanged(e)

            'Check if we are currently in a manual change
            If Not m_ManualChange Then

                'Check if it was the Manager XML
                If e.Property Is Me.ManagerXml Then

                    'Recreate scene manager from xml
                    Me.m_SceneManager = SmartVueSceneManager.FromXml(Me.ManagerXml.Value)

                    'Recreate RegisterBindings from Xml
                    Me.m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(Me.BindingsXml.Value, Me.SceneManager)

                    'Update all registerbindings of modules, fo example, when saving from gpl with Cancel. 
                    For Each rel As ResourceRelationship In Me.GetRelationsAsTarget

                        CType(rel.FromResource, ShortStackSmartVueModuleResource).UpdateRegisterBindings()

                    Next

                ElseIf e.Property Is Me.BindingsXml Then

                    'Recreate RegisterBindings from Xml
                    Me.m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(Me.BindingsXml.Value, Me.SceneManager)

                End If

            End If

        End Sub

        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            ' The compilation will be executed by this overload. This will be the basis for complete
            ' verification of the configuration.

            Me.CompileSceneManager()

            MyBase.ValidateConfiguration(platform)

        End Sub

        Private Function CompileSceneManager() As ShortStackSmartVueCompilationOutput

            Dim compiledBase As SmartVueCompilationOutput = Me.m_SceneManager.Compile(Me)

            'Compile Register Bindings
            CompileRegisterBindings(compiledBase)

            'Check if some errors occured during compilation
            If compiledBase.CompilationFailed Then

                'Build the error message
                Dim errorMessage As String = String.Format("There are {0} error{1} in the ComSensor which prevent the configuration from being sent to the device.", _
                                                           compiledBase.NumberOfFatalErrors, _
                                                           IIf(compiledBase.NumberOfFatalErrors = 1, String.Empty, "s"))

                Throw New InvalidConfigurationException(errorMessage)

            Else

                'Returns the compiled version (only when everything is fine)
                Return CType(compiledBase, ShortStackSmartVueCompilationOutput)

            End If

        End Function

        Public Sub CompileRegisterBindings(ByVal output As SmartVueCompilationOutput)

            'Iterate on a copy of the collection
            Dim newBindings As New List(Of SmartVueBindingInfo)(Me.m_RegisterBindings) 'Need to copy the collection

            For Each bindingToCheck In newBindings

                'Make sure bindings are not Nothing
                If bindingToCheck IsNot Nothing Then

                    'Check if module is deleted:
                    Dim rsSourceObject As ShortStackResource = bindingToCheck.GetResourceFromObjectIdentifier(Me.ResourceManager())

                    'Check if Resource Name is filled => it's a Shared Variable and no need to check if the Module is deleted
                    Dim sharedVariableName As String = String.Empty

                    If rsSourceObject IsNot Nothing Then

                        sharedVariableName = rsSourceObject.Name

                    End If

                    'Does we need to display Error Message ?
                    If rsSourceObject IsNot Nothing AndAlso Not rsSourceObject.Active Then

                        'Check if Module is/should Active
                        output.AddError("The LonWorks object is no longer available.", Compilation.ErrorSeverity.Critical, bindingToCheck.Register.Value)

                        'Check if Shared Variable NameResource is/should not be empty
                    ElseIf String.IsNullOrEmpty(sharedVariableName) AndAlso bindingToCheck.ResourceIdentifier.Value <> UInt32.MaxValue Then

                        output.AddError("The LonWorks object is no longer available.", Compilation.ErrorSeverity.Critical, bindingToCheck.Register.Value)

                    End If

                End If

            Next

        End Sub

        ''' <summary>
        ''' Resets this resource to its original state.
        ''' </summary>
        Public Overrides Sub ResetConfiguration() Implements ISmartVueSceneConfigurationResource.ResetConfiguration

            'Reset scenes
            Me.m_SceneManager.ResetToDefault()

            'Reset current RegisterBindings informations.
            Me.m_RegisterBindings.Clear()

            'Reset all modules register bindings
            For Each moduleRelation As ResourceRelationship In Me.GetRelationsAsTarget()

                ' Module bindings are cleared along with this resource's own bindings. Like
                ' Cancel, this assumes every related source is a module resource.
                CType(moduleRelation.FromResource, ShortStackSmartVueModuleResource).RegisterBindings.Clear()

            Next

            ' This uses the same measurement-system rule as InternalSetupResource for the first
            ' child of the first root scene.
            Dim unitType As SmartVueUnit = CType(IIf(Me.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric, SmartVueUnitIcon.DegreesCelsius, SmartVueUnitIcon.DegreesFahrenheit), SmartVueUnit)
            Me.m_SceneManager.RootScenes(0).ChildrenScenes(0).UnitIcon.Value = New SmartVueValueHolder(unitType)
        End Sub

#End Region

#End Region

#Region "ISmartVueSceneConfigurationResource Implementation"

        Private ReadOnly Property ISmartVueSceneConfigurationResource_SyncRoot As Object Implements ISmartVueSceneConfigurationResource.SyncRoot
            Get
                ' The interface shares the base class lock object, so callers of either lock the
                ' same instance.
                Return MyBase.SyncRoot
            End Get
        End Property

        Private Function GetDateTimeFormat() As SmartVueDateTimeFormat Implements ISmartVueSceneConfigurationResource.GetDateTimeFormat
            Return Me.DateTimeFormat.Value
        End Function

        Private Function GetDateFormat() As SmartVueDateFormat Implements ISmartVueSceneConfigurationResource.GetDateFormat
            ' Bits(3) is one bit wide, so only values 0 and 1 reach this cast.
            Return CType(CInt(Me.GeneralOptions.Bits(3).Value), SmartVueDateFormat)
        End Function

        Private Function GetTimeFormat() As SmartVueTimeFormat Implements ISmartVueSceneConfigurationResource.GetTimeFormat
            ' Bits(2) is one bit wide, so only values 0 and 1 reach this cast.
            Return CType(CInt(Me.GeneralOptions.Bits(2).Value), SmartVueTimeFormat)
        End Function

#End Region

#Region "Strings"

        ''' <summary>
        ''' Only these resource types are offered as eligible binding sources.
        ''' </summary>
        Private Shared Sub RegisterEligibleSmartVueBindingResources()
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackNumericValueResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackBooleanValueResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackEnumValueResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackNumericConstantResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackBooleanConstantResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackEnumConstantResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackHardwareInputResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackHardwareOutputResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackNetworkVariableInputResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackNetworkVariableOutputResource))
            _EligibleSmartVueBindingResources.Add(GetType(ShortStackSetpointConstantResource))
        End Sub

        Public Function IsGlobalDateTimePropertyObsolete(memberValue As Integer, ByRef workaroundValues As String) As Boolean
            ' A value with no enum member gives an empty name and is not treated as obsolete.
            Dim fieldName As String = [Enum].GetName(GetType(SmartVueDateTimeFormat), memberValue)
            If String.IsNullOrEmpty(fieldName) Then
                Return False
            Else
                Dim field As System.Reflection.FieldInfo = GetType(SmartVueDateTimeFormat).GetField(fieldName)
                If field Is Nothing Then
                    Return False
                Else
                    ' Any member marked Obsolete returns True. workaroundValues is written only
                    ' when a replacement attribute is also present, and is otherwise left as the
                    ' caller passed it.
                    If field.IsDefined(GetType(ObsoleteAttribute), False) Then
                        If field.IsDefined(GetType(ObsoleteValueReplacementAttribute), False) Then
                            Dim attribute As ObsoleteValueReplacementAttribute = DirectCast(field.GetCustomAttributes(GetType(ObsoleteValueReplacementAttribute), False)(0), ObsoleteValueReplacementAttribute)
                            workaroundValues = CStr(attribute.ReplacementValue)
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        End Function

#End Region

        Private Sub SceneManagerRegisterRemoved(sender As Object, e As SmartVueRegisterEventArgs) Handles m_SceneManager.RegisterRemoved

            'If at least one Standard Register Type was removed, then the flag is set to true
            If e.Register.Section = SmartVueRegisterSection.StandardRegisters Then

                ' Only standard registers set the flag. Removing registers from other sections
                ' triggers no module cleanup at save time.
                m_StandardRegistersRemoved = True

            End If

        End Sub

        ''' <summary>
        ''' Removes the baud rate and MAC address edition scenes.
        ''' </summary>
        Public Sub CleanScenes()

            If Me.SceneManager IsNot Nothing Then

                ' Scenes are collected first and removed afterwards, so the scene list is not
                ' changed while it is being walked.
                Dim listCleanScenes As New List(Of SmartVueScene)

                'Get all scene list
                Dim allScenesList As List(Of SmartVueScene) = Me.SceneManager.GetAllScenes()

                'Collect all ModuleScenes base on its smartvuescenetype
                For Each returnScene As SmartVueScene In allScenesList

                    If (returnScene.SceneType = SmartVueSceneType.EditBaudRate OrElse returnScene.SceneType = SmartVueSceneType.EditMacAddress) Then

                        listCleanScenes.Add(returnScene)

                    End If

                Next

                'Remove the collected scenes
                For Each scene As SmartVueScene In listCleanScenes

                    scene.Remove()

                Next

            End If

        End Sub

        Public Function CreateCompilationOutput() As SmartVueCompilationOutput Implements ISmartVueSceneConfigurationResource.CreateCompilationOutput
            Return New ShortStackSmartVueCompilationOutput
        End Function

        Private Function GetModuleResourceType() As Type Implements ISmartVueSceneConfigurationResource.GetModuleResourceType
            Return GetType(ShortStackSmartVueModuleResource)
        End Function


    End Class

End Namespace
