' Defines the abstract base for SmartSense configuration resources: a property container whose
' properties (name, timeouts, languages and nine system value holders) are registered in
' InitializeProperties and read back through typed getters by string key. InternalSetupResource
' must run before the system holders are usable: it borrows the enumeration, value, group
' definition and custom image managers from the common resource, then creates any missing system
' values through the value manager's factory. Every property change passes through
' OnResourcePropertyChanged, which advances the revision counter and keeps the language
' collection's handlers, filter delegates and default-language choices in step. Two CRC methods
' serialize the resource to XML, each under its own scope monitor, and hash the UTF-8 text with
' CRC32.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Threading
Imports System.Xml
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Subclasses supply the concrete resource type that Clone recreates through the resource
    ''' manager. The ObjectXmlWriter attribute routes XML output, including the text hashed by both
    ''' CRC methods, through SmartSenseConfigurationResourceXmlWriter. Serializable covers only the
    ''' fields not marked NonSerialized. The four managers, the two flags, the scope monitors and
    ''' the revision counter are not persisted. They are rebuilt by field initializers or by
    ''' InternalSetupResource after loading.
    ''' </summary>
    <Serializable, ObjectXmlWriter(GetType(SmartSenseConfigurationResourceXmlWriter))>
    Public MustInherit Class SmartSenseConfigurationResource
        Inherits SmartSenseResourceEntity
        Implements ICloneable
        Implements IEnumerationsUser
        Implements ISmartSenseResource
        Implements ISmartSenseValueManagerProvider
        Implements ISmartSenseValueHolderContainer
        Implements ISmartSenseConfigurationCrcDataProvider
        Implements ISmartSenseCompilableCrcDataProvider


#Region "Private Members"

        ''' <summary>
        ''' The managers are held WithEvents so that the Handles clauses on the empty overridable
        ''' handlers below attach when InternalSetupResource assigns them. They detach when Delete
        ''' sets them to Nothing. Being NonSerialized, all four are Nothing after deserialization
        ''' until setup runs again.
        ''' </summary>
        <NonSerialized()> Private WithEvents m_EnumerationManager As SmartSenseEnumerationManager
        <NonSerialized()> Private WithEvents m_ValueManager As SmartSenseValueManager
        ''' <summary>
        ''' Re-entrancy guard for the language bookkeeping. While it is True,
        ''' OnResourcePropertyChanged skips its refresh block, so notifications raised by
        ''' RefreshDefaultLanguages and RefreshAvailableLanguages cannot start another round of
        ''' refreshes. Every place that sets it restores False in a Finally block.
        ''' </summary>
        <NonSerialized()> Private m_ManualChange As Boolean
        ''' <summary>
        ''' Plain flag set by SuspendReferenceHolderObjectsUpdate and cleared by
        ''' ResumeReferenceHolderObjectsUpdate. It is not a counter, so a single Resume ends any
        ''' number of nested Suspend calls. This class only exposes it to subclasses through
        ''' IsReferenceHolderObjectsUpdateSuspended.
        ''' </summary>
        <NonSerialized()> Private m_IsReferenceHolderObjectsUpdateSuspended As Boolean
        <NonSerialized()> Private WithEvents m_GroupDefinitionManager As SmartSenseGroupDefinitionManager
        <NonSerialized()> Private WithEvents m_CustomImageManager As SmartSenseCustomImageManager

#End Region

#Region "Overidden properties"

        ''' <summary>
        ''' Gets the name to use when entity name must be shown to end users.
        ''' </summary>
        ''' <value>
        ''' The entity name.
        ''' </value>
        Protected Overrides ReadOnly Property EntityName As String
            Get
                ' The user-facing name is the current ObjectName value, so renaming the object
                ' changes what is shown. Because ObjectName resets to an empty string, a reset
                ' also yields an empty entity name.
                Return ObjectName.Value
            End Get
        End Property

#End Region

#Region "Properties"

        ''' <summary>
        ''' The name property.
        ''' </summary>
        ''' <value>The name property.</value>
        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False)>
        Public ReadOnly Property ObjectName() As ReflectionMemberProperty(Of String)
            Get
                ' Looks up the property registered under the same string key in
                ' InitializeProperties. Every typed getter in this class follows this pattern, so
                ' the key and the generic type here must match the ones used at registration.
                Return CType(Properties("ObjectName"), ReflectionMemberProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Gets the enumeration manager of this resource.
        ''' </summary>
        Public ReadOnly Property EnumerationManager As SmartSenseEnumerationManager
            Get
                Return m_EnumerationManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the value manager of this resource.
        ''' </summary>
        Public ReadOnly Property ValueManager As SmartSenseValueManager Implements ISmartSenseValueManagerProvider.ValueManager
            Get
                Return m_ValueManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the group definition manager of this resource.
        ''' </summary>
        Public ReadOnly Property GroupDefinitionManager As SmartSenseGroupDefinitionManager
            Get
                Return m_GroupDefinitionManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the custom image manager of this resource.
        ''' </summary>
        Public ReadOnly Property CustomImageManager As SmartSenseCustomImageManager
            Get
                Return m_CustomImageManager
            End Get
        End Property

        ''' <summary>
        ''' Display ambient temperature from internal sensor (if available)
        ''' </summary>
        <Category("Wireless room sensors")>
        <DisplayName("Show ambient temperature from internal sensor (if available)")>
        <DefaultValue(True)>
        Public ReadOnly Property ShowTemperatureInternalSensorOnRemoteControl() As GenericProperty(Of Boolean)
            Get
                ' Defaults to True through the DefaultValue attribute; the property is created in
                ' InitializeProperties without an explicit value.
                Return CType(Properties("ShowTemperatureInternalSensorOnRemoteControl"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Display humidity from internal sensor (if available)
        ''' </summary>
        <Category("Wireless room sensors")>
        <DisplayName("Show humidity from internal sensor (if available)")>
        <DefaultValue(True)>
        Public ReadOnly Property ShowHumidityInternalSensorOnRemoteControl() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("ShowHumidityInternalSensorOnRemoteControl"), GenericProperty(Of Boolean))
            End Get
        End Property
        ''' <summary>
        ''' Holds the value of the remote temperature A used by the system (e.g.: It displays the ambient temperature)
        ''' </summary> 
        <Category("Remote controls")>
        <DisplayName("Remote temperature A")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property SystemRemoteTemperatureAValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                ' The nine value-holder properties are hidden from the grid and merged into the
                ' parent display. Their holders start with reference management disabled and are
                ' linked to system values only during InternalSetupResource.
                Return CType(Properties("SystemRemoteTemperatureAValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Holds the value of the remote humidity A used by the system (e.g.: It displays the ambient humidity)
        ''' </summary> 
        <Category("Remote controls")>
        <DisplayName("Remote humidity A")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property SystemRemoteHumidityAValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("SystemRemoteHumidityAValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Holds the value of the remote status A used by the system
        ''' </summary> 
        <Category("Remote controls")>
        <DisplayName("Remote status A")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property SystemRemoteStatusAValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("SystemRemoteStatusAValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Holds the value of the remote RSSI A used
        ''' </summary> 
        <Category("Remote controls")>
        <DisplayName("Remote RSSI A")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property SystemRemoteRSSIAValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("SystemRemoteRSSIAValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Holds the value of the remote temperature B used by the system (e.g.: It displays the ambient temperature)
        ''' </summary> 
        <Category("Remote controls")>
        <DisplayName("Remote temperature B")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property SystemRemoteTemperatureBValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("SystemRemoteTemperatureBValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Holds the value of the remote humidity B used by the system (e.g.: It displays the ambient humidity)
        ''' </summary> 
        <Category("Remote controls")>
        <DisplayName("Remote humidity B")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property SystemRemoteHumidityBValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("SystemRemoteHumidityBValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Holds the value of the remote status B used by the system
        ''' </summary> 
        <Category("Remote controls")>
        <DisplayName("Remote status B")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property SystemRemoteStatusBValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("SystemRemoteStatusBValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Holds the value of the remote RSSI B used
        ''' </summary> 
        <Category("Remote controls")>
        <DisplayName("Remote RSSI B")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property SystemRemoteRSSIBValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("SystemRemoteRSSIBValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the rolling timeout.
        ''' </summary>
        <Browsable(False)>
        <Category("Timeouts")>
        <DisplayName("Rolling timeout")>
        <XmlElementName("RollingTimeout")>
        <DefaultValue(5)>
        <CustomEnumProvider("OnQuerySmartSenseRollingTimeout", False, True)>
        <ValueRepresentation(ValueRepresentation.Index)>
        Public Overridable ReadOnly Property RollingTimeout() As GenericProperty(Of Integer)
            Get
                ' The offered choices come from OnQuerySmartSenseRollingTimeout, named in the
                ' CustomEnumProvider attribute. That method keeps SmartSenseTimeout keys 1 to 15,
                ' and the default of 5 lies inside that range.
                Return CType(Properties("RollingTimeout"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the edition timeout.
        ''' </summary>
        <Category("Timeouts")>
        <DisplayName("Edition timeout")>
        <XmlElementName("EditionTimeout")>
        <DefaultValue(15)>
        <CustomEnumProvider("OnQuerySmartSenseEditionTimeout", False, True)>
        <ValueRepresentation(ValueRepresentation.Index)>
        Public Overridable ReadOnly Property EditionTimeout() As GenericProperty(Of Integer)
            Get
                ' The choices come from OnQuerySmartSenseEditionTimeout, which keeps keys 5 to 60;
                ' the default of 15 lies in that range.
                Return CType(Properties("EditionTimeout"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the session timeout.
        ''' </summary>
        <Category("Timeouts")>
        <DisplayName("Session timeout")>
        <XmlElementName("SessionTimeout")>
        <DefaultValue(30)>
        <CustomEnumProvider("OnQuerySmartSenseSessionTimeout", False, True)>
        <ValueRepresentation(ValueRepresentation.Index)>
        Public Overridable ReadOnly Property SessionTimeout() As GenericProperty(Of Integer)
            Get
                ' The choices come from OnQuerySmartSenseSessionTimeout, which uses the same 5 to
                ' 60 key range as the edition timeout; the default of 30 is inside it.
                Return CType(Properties("SessionTimeout"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the screen timeout.
        ''' </summary>
        <Category("Timeouts")>
        <DisplayName("Screen timeout")>
        <XmlElementName("ScreenTimeout")>
        <DefaultValue(120)>
        <CustomEnumProvider("OnQuerySmartSenseScreenTimeout", False, True)>
        <ValueRepresentation(ValueRepresentation.Index)>
        Public Overridable ReadOnly Property ScreenTimeout() As GenericProperty(Of Integer)
            Get
                ' The choices come from OnQuerySmartSenseScreenTimeout, which keeps only six exact
                ' keys; the default of 120 is one of them.
                Return CType(Properties("ScreenTimeout"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the BLE timeout.
        ''' </summary>
        <Browsable(False)>
        <Category("Timeouts")>
        <DisplayName("BLE timeout")>
        <XmlElementName("BLETimeout")>
        <DefaultValue(1200)>
        <ValueRepresentation(ValueRepresentation.Index)>
        Public Overridable ReadOnly Property BLETimeout() As GenericProperty(Of Integer)
            Get
                ' No CustomEnumProvider is attached, and OnQuerySmartSenseTimeout has no branch
                ' for this property. InternalSetupResource resets it to its default of 1200 on
                ' every setup, whatever value was loaded.
                Return CType(Properties("BLETimeout"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Holds the value of the default screen mode (normal, info night, auto night...)
        ''' </summary> 
        <Category("Screen")>
        <DisplayName("Wake-up screen")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property SystemWakeupScreenValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("SystemWakeupScreenValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the default language.
        ''' </summary>
        <Category("Languages")>
        <DisplayName("Default language")>
        <CustomEnumProvider("GetSelectedLanguages", False, True)>
        Public ReadOnly Property DefaultLanguage() As GenericProperty(Of String)
            Get
                ' The choices are the display names returned by GetSelectedLanguages, so only
                ' languages currently in the Languages collection can be picked.
                ' RefreshDefaultLanguages re-notifies this property whenever that collection
                ' changes.
                Return CType(Properties("DefaultLanguage"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Gets the collection of languages available for a remote control.
        ''' </summary>
        <Category("Languages")>
        <DisplayName("Available languages")>
        <XmlElementPath("Configuration/Languages")>
        <XmlElementName("")>
        <ManageableCollection(True, MinCount:=1)>
        <CollectionValidationMode(CollectionValidationMode.RemoveErroneousElements)>
        Public ReadOnly Property Languages() As GenericProperty(Of ObjectPropertyContainerCollection(Of SmartSenseLanguageInfo))
            Get
                ' The ManageableCollection attribute sets a minimum of one entry, and
                ' SetLanguagesCollectionMaxCount writes its maximum during initialization. Items
                ' are added and removed through the collection's Inserting, Inserted and Removed
                ' events, which RegisterLanguageCollection hooks.
                Return CType(Properties("Languages"), GenericProperty(Of ObjectPropertyContainerCollection(Of SmartSenseLanguageInfo)))
            End Get
        End Property

#End Region

#Region "private fields"
        ''' <summary>
        ''' Separate monitors for the two CRC computations let code reached during the XML write
        ''' tell a configuration-CRC write from a compilable-CRC write. The monitor is NonSerialized
        ''' and recreated by its field initializer, so a loaded object starts outside any scope.
        ''' </summary>
        <NonSerialized>
        Private ReadOnly m_ConfigurationDataXmlWrittingMonitor As New Braretix.Shared.Runtime.ConcurrentExecutionScopeMonitor()
        Private ReadOnly Property ConfigurationDataXmlWrittingMonitor As Braretix.Shared.Runtime.ConcurrentExecutionScopeMonitor
            Get
                Return m_ConfigurationDataXmlWrittingMonitor
            End Get
        End Property
        ''' <summary>
        ''' True only while GetConfigurationCrcData is inside its ConcurrentExecutionScope, that is,
        ''' during the XML write it performs.
        ''' </summary>
        Public ReadOnly Property IsComputingConfigurationCrcData As Boolean Implements ISmartSenseConfigurationCrcDataProvider.IsComputingConfigurationCrcData
            Get
                Return ConfigurationDataXmlWrittingMonitor.CurrentlyWithinScope
            End Get
        End Property
        <NonSerialized>
        Private ReadOnly m_CompilableDataXmlWrittingMonitor As New Braretix.Shared.Runtime.ConcurrentExecutionScopeMonitor()
        Private ReadOnly Property CompilableDataXmlWrittingMonitor As Braretix.Shared.Runtime.ConcurrentExecutionScopeMonitor
            Get
                Return m_CompilableDataXmlWrittingMonitor
            End Get
        End Property
        ''' <summary>
        ''' True only while GetCompilableCrcData is writing its XML. It is independent of
        ''' IsComputingConfigurationCrcData, so at most the flag of the method currently running is
        ''' set by this class.
        ''' </summary>
        Public ReadOnly Property IsComputingCompilableCrcData As Boolean Implements ISmartSenseCompilableCrcDataProvider.IsComputingCompilableCrcData
            Get
                Return CompilableDataXmlWrittingMonitor.CurrentlyWithinScope
            End Get
        End Property

        ''' <summary>
        ''' Counter advanced on every value change in OnResourcePropertyChanged. It is not
        ''' persisted, so each deserialized instance starts from a newly created counter rather than
        ''' the saved one.
        ''' </summary>
        <NonSerialized>
        Private ReadOnly m_ConfigurationRevison As New RevisionCounter With {.AllowAutomaticReset = UInteger.MaxValue}
#End Region

#Region "public properties"
        Public ReadOnly Property ConfigurationRevison As Braretix.Shared.Configuration.RevisionCounter
            Get
                Return m_ConfigurationRevison
            End Get
        End Property
#End Region

#Region "explicit private implementations"
        ''' <summary>
        ''' Exposes the counter's Current value through the compilable-CRC interface. Interface
        ''' users therefore read the same counter that OnResourcePropertyChanged advances.
        ''' </summary>
        Private ReadOnly Property ISmartSenseCompilableCrcDataProvider_ConfigurationRevisionNumber As UInteger Implements ISmartSenseCompilableCrcDataProvider.ConfigurationRevisionNumber
            Get
                Return ConfigurationRevison.Current
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Protected because the class is MustInherit; the index is handed unchanged to
        ''' SmartSenseResourceEntity.
        ''' </summary>
        Protected Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Serialization constructor. In VB the field initializers for the NonSerialized monitors
        ''' and revision counter run after MyBase.New returns, while the managers stay Nothing until
        ''' InternalSetupResource.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overidden methods"

        ''' <summary>
        ''' Registers this class's properties on top of the base ones. Order matters: later steps
        ''' read properties through their typed getters, so every Properties.Add must come before
        ''' the holder adjustments and the Languages setup below.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            MyBase.InitializeProperties()

            ' ObjectName is inserted just ahead of ObjectDescription so it is listed before it,
            ' and its reset value is set to an empty string.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            ObjectName.PropertyResetValue = String.Empty

            Properties.Add(New GenericProperty(Of Boolean)(Me, "ShowTemperatureInternalSensorOnRemoteControl"))
            Properties.Add(New GenericProperty(Of Boolean)(Me, "ShowHumidityInternalSensorOnRemoteControl"))
            ' Each system holder gets a display name, value type, category, a True flag and one or
            ' more template names. Only the two temperature holders pass two templates, one metric
            ' and one US.
            Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SystemRemoteTemperatureAValue", New SmartSenseEntityValueHolder("System Remote Temperature A",
                                                                                                                                                                  SmartSenseValueType.Numeric,
                                                                                                                                                                  SmartSenseCategory.Temperature,
                                                                                                                                                                  True,
                                                                                                                                                                  "SystemRemoteATemperatureMetricValueTemplate",
                                                                                                                                                                  "SystemRemoteATemperatureUSValueTemplate")))
            Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SystemRemoteHumidityAValue", New SmartSenseEntityValueHolder("System Remote Humidity A",
                                                                                                                                                             SmartSenseValueType.Numeric,
                                                                                                                                                             SmartSenseCategory.Humidity,
                                                                                                                                                             True,
                                                                                                                                                             "SystemRemoteAHumidityValueTemplate")))

            Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SystemRemoteStatusAValue", New SmartSenseEntityValueHolder("System Remote Status A",
                                                                                                                                                             SmartSenseValueType.Enumeration,
                                                                                                                                                             SmartSenseCategory.RemoteControl,
                                                                                                                                                             True,
                                                                                                                                                             "SystemRemoteAStatusValueTemplate")))
            Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SystemRemoteRSSIAValue", New SmartSenseEntityValueHolder("System Remote RSSI A",
                                                                                                                                                             SmartSenseValueType.Numeric,
                                                                                                                                                             SmartSenseCategory.RemoteControl,
                                                                                                                                                             True,
                                                                                                                                                             "SystemRemoteARSSIValueTemplate")))
            Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SystemRemoteTemperatureBValue", New SmartSenseEntityValueHolder("System Remote Temperature B",
                                                                                                                                                                  SmartSenseValueType.Numeric,
                                                                                                                                                                  SmartSenseCategory.Temperature,
                                                                                                                                                                  True,
                                                                                                                                                                  "SystemRemoteBTemperatureMetricValueTemplate",
                                                                                                                                                                  "SystemRemoteBTemperatureUSValueTemplate")))
            Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SystemRemoteHumidityBValue", New SmartSenseEntityValueHolder("System Remote Humidity B",
                                                                                                                                                             SmartSenseValueType.Numeric,
                                                                                                                                                             SmartSenseCategory.Humidity,
                                                                                                                                                             True,
                                                                                                                                                             "SystemRemoteBHumidityValueTemplate")))
            Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SystemRemoteStatusBValue", New SmartSenseEntityValueHolder("System Remote Status B",
                                                                                                                                                             SmartSenseValueType.Enumeration,
                                                                                                                                                             SmartSenseCategory.RemoteControl,
                                                                                                                                                             True,
                                                                                                                                                             "SystemRemoteBStatusValueTemplate")))
            Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SystemRemoteRSSIBValue", New SmartSenseEntityValueHolder("System Remote RSSI B",
                                                                                                                                                             SmartSenseValueType.Numeric,
                                                                                                                                                             SmartSenseCategory.RemoteControl,
                                                                                                                                                             True,
                                                                                                                                                             "SystemRemoteBRSSIValueTemplate")))
            ' The timeout properties get no explicit value here; their defaults are declared
            ' through the DefaultValue attributes on the getters (5, 15, 30, 120 and 1200).
            Properties.Add(New GenericProperty(Of Integer)(Me, "RollingTimeout"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "EditionTimeout"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "SessionTimeout"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "ScreenTimeout"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "BLETimeout"))
            Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SystemWakeupScreenValue", New SmartSenseEntityValueHolder("System Wake-up Screen",
                                                                                                                                                             SmartSenseValueType.Numeric,
                                                                                                                                                             SmartSenseCategory.Occupancy,
                                                                                                                                                             True,
                                                                                                                                                             "SystemWakeupScreenValueTemplate")))

            ' The default language starts as the display name of the "en" language file. This
            ' matches the single entry added to Languages below, so at creation the default is one
            ' of the offered choices.
            Properties.Add(New GenericProperty(Of String)(Me, "DefaultLanguage", SmartSenseLanguageHelper.GetLanguageFileDisplayName("en")))
            Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of SmartSenseLanguageInfo))(Me, "Languages", New ObjectPropertyContainerCollection(Of SmartSenseLanguageInfo)()))

            ' Hide the system values for the SmartApp
            SystemRemoteTemperatureAValue.Value.ReferenceManagementEnabledProperty.Value = False
            ' With reference management off, ValidateProperty skips these holders until
            ' AssignSystemValues turns it back on during setup.
            SystemRemoteHumidityAValue.Value.ReferenceManagementEnabledProperty.Value = False
            SystemRemoteStatusAValue.Value.ReferenceManagementEnabledProperty.Value = False
            SystemRemoteRSSIAValue.Value.ReferenceManagementEnabledProperty.Value = False
            SystemRemoteTemperatureBValue.Value.ReferenceManagementEnabledProperty.Value = False
            SystemRemoteHumidityBValue.Value.ReferenceManagementEnabledProperty.Value = False
            SystemRemoteStatusBValue.Value.ReferenceManagementEnabledProperty.Value = False
            SystemRemoteRSSIBValue.Value.ReferenceManagementEnabledProperty.Value = False
            SystemWakeupScreenValue.Value.ReferenceManagementEnabledProperty.Value = False

            ' Seeds the collection with English so the MinCount of one holds from the start. The
            ' handlers are registered only after this Add, so the duplicate check in
            ' OnLanguageAdding and the work in OnLanguageAdded do not run for this first entry.
            Languages.Value.Add(New SmartSenseLanguageInfo(SmartSenseLanguageHelper.GetLanguageFileDisplayName("en"), True))
            SetLanguagesCollectionMaxCount()
            RegisterLanguageCollection(Languages.Value)

            ' Save runs last, after every property and the seeded language are in place.
            Me.Save()

        End Sub

        ''' <summary>
        ''' Clears the manager references after ownership is released. Because the fields are
        ''' WithEvents, setting them to Nothing also detaches the Handles-based handlers, so the
        ''' shared managers stop calling into a deleted resource.
        ''' </summary>
        Public Overrides Sub Delete()

            ' Release ownership before deleting values...
            ReleaseOwnership()

            m_EnumerationManager = Nothing
            m_ValueManager = Nothing
            m_GroupDefinitionManager = Nothing
            m_CustomImageManager = Nothing

            MyBase.Delete()
        End Sub

        ''' <summary>
        ''' Links this resource to the common resource of its ResourceManager through a Uses
        ''' relation and borrows that resource's four managers. Each configuration resource set up
        ''' against the same common resource therefore works with the same manager instances.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            Dim commonResource As SmartSenseCommonResource = GetCommonResource()
            ResourceManager.AddRelation(Me, commonResource, ResourceRelationshipType.Uses)

            ' Assigning the WithEvents fields attaches the handlers below. ValueManager must be
            ' set before AssignSystemValues, which calls ValueManager.Factory.
            m_EnumerationManager = commonResource.EnumerationManager
            m_ValueManager = commonResource.ValueManager
            m_GroupDefinitionManager = commonResource.GroupDefinitionManager
            m_CustomImageManager = commonResource.CustomImageManager

            MyBase.InternalSetupResource()

            ' Reset BLETimeout to its default value in the setup method instead of during 
            ' initialization, as this value can be modified through the properties XML
            ' file, and the setup will be performed before the DeserializationFinished event.
            BLETimeout.ResetToDefault()
            BLETimeout.Save()

            ' Runs after base setup and after the BLETimeout reset, and links each system holder
            ' to a value object.
            AssignSystemValues()

        End Sub

        ''' <summary>
        ''' There are nine holders with one helper each. The call order only decides the order in
        ''' which missing system values are created by the factory.
        ''' </summary>
        Private Sub AssignSystemValues()

            ' Retrieve the value objects for the system values.
            AssignSystemRemoteTemperatureAValue()
            AssignSystemRemoteHumidityAValue()
            AssignSystemRemoteStatusAValue()
            AssignSystemRemoteRSSIAValue()
            AssignSystemRemoteTemperatureBValue()
            AssignSystemRemoteHumidityBValue()
            AssignSystemRemoteStatusBValue()
            AssignSystemRemoteRSSIBValue()
            AssignSystemWakeupScreenValue()
        End Sub

        ''' <summary>
        ''' Turns on static values and reference management, then links the holder only if its
        ''' reference index is still -1. A holder loaded with, say, index 42 keeps that index and no
        ''' new system value is created, so repeated setups do not multiply values. Save is called
        ''' only when an index was just assigned.
        ''' </summary>
        Private Sub AssignSystemRemoteTemperatureAValue()
            SystemRemoteTemperatureAValue.Value.CanUseStaticValue.Value = True
            SystemRemoteTemperatureAValue.Value.ReferenceManagementEnabledProperty.Value = True
            If SystemRemoteTemperatureAValue.Value.ReferenceIndexProperty.Value = -1 Then
                SystemRemoteTemperatureAValue.Value.ReferenceIndexProperty.Value = Me.ValueManager.Factory.CreateSystemRemoteSpaceTempAValue().Index
                SystemRemoteTemperatureAValue.Save()
            End If
        End Sub
        ''' <summary>
        ''' Same pattern as the temperature A helper, but the factory call creates the relative
        ''' humidity A value.
        ''' </summary>
        Private Sub AssignSystemRemoteHumidityAValue()
            SystemRemoteHumidityAValue.Value.CanUseStaticValue.Value = True
            SystemRemoteHumidityAValue.Value.ReferenceManagementEnabledProperty.Value = True
            If SystemRemoteHumidityAValue.Value.ReferenceIndexProperty.Value = -1 Then
                SystemRemoteHumidityAValue.Value.ReferenceIndexProperty.Value = Me.ValueManager.Factory.CreateSystemRemoteRelativeHumidityAValue().Index
                SystemRemoteHumidityAValue.Save()
            End If
        End Sub
        Private Sub AssignSystemRemoteStatusAValue()
            SystemRemoteStatusAValue.Value.CanUseStaticValue.Value = True
            SystemRemoteStatusAValue.Value.ReferenceManagementEnabledProperty.Value = True
            If SystemRemoteStatusAValue.Value.ReferenceIndexProperty.Value = -1 Then
                SystemRemoteStatusAValue.Value.ReferenceIndexProperty.Value = Me.ValueManager.Factory.CreateSystemRemoteStatusAValue().Index
                SystemRemoteStatusAValue.Save()
            End If
        End Sub
        Private Sub AssignSystemRemoteRSSIAValue()
            SystemRemoteRSSIAValue.Value.CanUseStaticValue.Value = True
            SystemRemoteRSSIAValue.Value.ReferenceManagementEnabledProperty.Value = True
            If SystemRemoteRSSIAValue.Value.ReferenceIndexProperty.Value = -1 Then
                SystemRemoteRSSIAValue.Value.ReferenceIndexProperty.Value = Me.ValueManager.Factory.CreateSystemRemoteRSSIAValue().Index
                SystemRemoteRSSIAValue.Save()
            End If
        End Sub
        Private Sub AssignSystemRemoteTemperatureBValue()
            SystemRemoteTemperatureBValue.Value.CanUseStaticValue.Value = True
            SystemRemoteTemperatureBValue.Value.ReferenceManagementEnabledProperty.Value = True
            If SystemRemoteTemperatureBValue.Value.ReferenceIndexProperty.Value = -1 Then
                SystemRemoteTemperatureBValue.Value.ReferenceIndexProperty.Value = Me.ValueManager.Factory.CreateSystemRemoteSpaceTempBValue().Index
                SystemRemoteTemperatureBValue.Save()
            End If
        End Sub
        Private Sub AssignSystemRemoteHumidityBValue()
            SystemRemoteHumidityBValue.Value.CanUseStaticValue.Value = True
            SystemRemoteHumidityBValue.Value.ReferenceManagementEnabledProperty.Value = True
            If SystemRemoteHumidityBValue.Value.ReferenceIndexProperty.Value = -1 Then
                SystemRemoteHumidityBValue.Value.ReferenceIndexProperty.Value = Me.ValueManager.Factory.CreateSystemRemoteRelativeHumidityBValue().Index
                SystemRemoteHumidityBValue.Save()
            End If
        End Sub
        Private Sub AssignSystemRemoteStatusBValue()
            SystemRemoteStatusBValue.Value.CanUseStaticValue.Value = True
            SystemRemoteStatusBValue.Value.ReferenceManagementEnabledProperty.Value = True
            If SystemRemoteStatusBValue.Value.ReferenceIndexProperty.Value = -1 Then
                SystemRemoteStatusBValue.Value.ReferenceIndexProperty.Value = Me.ValueManager.Factory.CreateSystemRemoteStatusBValue().Index
                SystemRemoteStatusBValue.Save()
            End If
        End Sub
        Private Sub AssignSystemRemoteRSSIBValue()
            SystemRemoteRSSIBValue.Value.CanUseStaticValue.Value = True
            SystemRemoteRSSIBValue.Value.ReferenceManagementEnabledProperty.Value = True
            If SystemRemoteRSSIBValue.Value.ReferenceIndexProperty.Value = -1 Then
                SystemRemoteRSSIBValue.Value.ReferenceIndexProperty.Value = Me.ValueManager.Factory.CreateSystemRemoteRSSIBValue().Index
                SystemRemoteRSSIBValue.Save()
            End If
        End Sub
        ''' <summary>
        ''' Same pattern again. The wake-up screen holder is numeric in the Occupancy category, and
        ''' its value comes from CreateSystemWakeupScreenValue.
        ''' </summary>
        Private Sub AssignSystemWakeupScreenValue()
            SystemWakeupScreenValue.Value.CanUseStaticValue.Value = True
            SystemWakeupScreenValue.Value.ReferenceManagementEnabledProperty.Value = True
            If SystemWakeupScreenValue.Value.ReferenceIndexProperty.Value = -1 Then
                SystemWakeupScreenValue.Value.ReferenceIndexProperty.Value = Me.ValueManager.Factory.CreateSystemWakeupScreenValue().Index
                SystemWakeupScreenValue.Save()
            End If
        End Sub

        ''' <summary>
        ''' Re-applies only CanUseStaticValue on the nine system holders. Unlike the Assign helpers,
        ''' it leaves reference management and reference indexes untouched and calls no Save.
        ''' </summary>
        Public Overridable Sub FixValueHolders()
            SystemWakeupScreenValue.Value.CanUseStaticValue.Value = True
            SystemRemoteTemperatureAValue.Value.CanUseStaticValue.Value = True
            SystemRemoteHumidityAValue.Value.CanUseStaticValue.Value = True
            SystemRemoteStatusAValue.Value.CanUseStaticValue.Value = True
            SystemRemoteRSSIAValue.Value.CanUseStaticValue.Value = True
            SystemRemoteTemperatureBValue.Value.CanUseStaticValue.Value = True
            SystemRemoteHumidityBValue.Value.CanUseStaticValue.Value = True
            SystemRemoteStatusBValue.Value.CanUseStaticValue.Value = True
            SystemRemoteRSSIBValue.Value.CanUseStaticValue.Value = True
        End Sub

        ''' <summary>
        ''' Resolves the common resource from this object's ResourceManager on each call; nothing is
        ''' cached in this class.
        ''' </summary>
        Public Overrides Function GetCommonResource() As SmartSenseCommonResource
            Return SmartSenseCommonResource.GetSmartSenseCommonResource(ResourceManager)
        End Function

        ''' <summary>
        ''' Runs for every property change of this resource, in this order: advance the revision,
        ''' move the language handlers when the Languages collection object itself is replaced, and
        ''' refresh the language display lists. The event is passed to the base class last.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            If e.RootEvent.ValueChanged Then
                ' The null-conditional call covers a change event raised before the field
                ' initializer has run. In VB that initializer executes only after MyBase.New
                ' returns, so in that case the increment is skipped.
                ConfigurationRevison?.Increase()
            End If

            ' Special processing if the targeted property is the language collection.
            If (e.RootEvent.Property Is Languages) AndAlso e.RootEvent.ValueChanged Then
                ' When the collection object is replaced, the old one loses its handlers and
                ' filter delegates and the new one gains them. A Nothing on either side is
                ' skipped, so setting Languages to Nothing only unregisters.
                If e.RootEvent.OldValue IsNot Nothing Then
                    UnregisterLanguageCollection(DirectCast(e.RootEvent.OldValue, ObjectPropertyContainerCollection(Of SmartSenseLanguageInfo)))
                End If
                If e.RootEvent.NewValue IsNot Nothing Then
                    RegisterLanguageCollection(DirectCast(e.RootEvent.NewValue, ObjectPropertyContainerCollection(Of SmartSenseLanguageInfo)))
                End If
            End If

            ' Manually adjust the default and available languages.
            If Not m_ManualChange AndAlso e.RootEvent.ValueChanged Then
                ' The flag is raised before refreshing, so NotifyValueChanged calls from the
                ' refresh methods that come back here skip this block and cannot recurse. Finally
                ' restores the flag even if a refresh throws.
                Try
                    m_ManualChange = True

                    ' Tests e.Property, while the block above tests e.RootEvent.Property. The
                    ' refreshes here run only when the event's own property is Languages.
                    If e.Property Is Languages Then
                        ' Need to refresh all the language display names stored in the different 
                        ' languages instances.
                        RefreshDefaultLanguages()
                        RefreshAvailableLanguages()
                    End If
                Finally
                    m_ManualChange = False
                End Try
            End If

            ' The base handling runs after the revision bump and the language bookkeeping, so it
            ' sees handlers and display lists already updated.
            MyBase.OnResourcePropertyChanged(e)
        End Sub

#End Region

        ''' <summary>
        ''' Handles the value property changed event.
        ''' </summary>
        ''' <param name="sender">The object sending the event.</param>
        ''' <param name="e">Event arguments.</param>
        Protected Overridable Sub OnValuePropertyChanged(sender As Object, e As SmartSenseValuePropertyChangedEventArgs) Handles m_ValueManager.ValuePropertyChanged
        End Sub

        ''' <summary>
        ''' Handles the value user added event.
        ''' </summary>
        ''' <param name="sender">The object sending the event.</param>
        ''' <param name="e">Event arguments.</param>
        Protected Overridable Sub OnValueUserAdded(sender As Object, e As SmartSenseValueUserAddedEventArgs) Handles m_ValueManager.ValueUserAdded
        End Sub

        ''' <summary>
        ''' Handles the value user removed event.
        ''' </summary>
        ''' <param name="sender">The object sending the event.</param>
        ''' <param name="e">Event arguments.</param>
        Protected Overridable Sub OnValueUserRemoved(sender As Object, e As SmartSenseValueUserRemovedEventArgs) Handles m_ValueManager.ValueUserRemoved
        End Sub

        ''' <summary>
        ''' Handles the group definition user added event.
        ''' </summary>
        ''' <param name="sender">The object sending the event.</param>
        ''' <param name="e">Event arguments.</param>
        Protected Overridable Sub OnGroupDefinitionUserAdded(sender As Object, e As SmartSenseGroupDefinitionUserAddedEventArgs) Handles m_GroupDefinitionManager.GroupDefinitionUserAdded
        End Sub

        ''' <summary>
        ''' Handles the group definition user removed event.
        ''' </summary>
        ''' <param name="sender">The object sending the event.</param>
        ''' <param name="e">Event arguments.</param>
        Protected Overridable Sub OnGroupDefinitionUserRemoved(sender As Object, e As SmartSenseGroupDefinitionUserRemovedEventArgs) Handles m_GroupDefinitionManager.GroupDefinitionUserRemoved
        End Sub

        ''' <summary>
        ''' Handles the custom image user aded event.
        ''' </summary>
        ''' <param name="sender">The object sending the event.</param>
        ''' <param name="e">Event arguments.</param>
        Protected Overridable Sub OnCustomImageUserAdded(sender As Object, e As SmartSenseCustomImageUserAddedEventArgs) Handles m_CustomImageManager.CustomImageUserAdded
        End Sub

        ''' <summary>
        ''' Handles the custom image user removed event.
        ''' </summary>
        ''' <param name="sender">The object sending the event.</param>
        ''' <param name="e">Event arguments.</param>
        Protected Overridable Sub OnCustomImageUserRemoved(sender As Object, e As SmartSenseCustomImageUserRemovedEventArgs) Handles m_CustomImageManager.CustomImageUserRemoved
        End Sub


        ''' <summary>
        ''' Serializes the whole resource into an XmlDocument and returns its markup. All of this
        ''' happens inside a scope on the configuration monitor, so IsComputingConfigurationCrcData
        ''' reads True for the duration of the write. The Using block closes the scope even if the
        ''' write throws.
        ''' </summary>
        Public Function GetConfigurationCrcData() As String Implements ISmartSenseConfigurationCrcDataProvider.GetConfigurationCrcData
            Using New Braretix.Shared.Runtime.ConcurrentExecutionScope(ConfigurationDataXmlWrittingMonitor)
                Dim doc As New XmlDocument()
                ObjectXmlHelper.WriteToXmlNode(Me, doc)
                Return doc.InnerXml
            End Using
        End Function
        ''' <summary>
        ''' Encodes the configuration XML as UTF-8, hashes it with CRC32 and converts the hash bytes
        ''' to a UInt32 with BinaryConverter. The result depends only on the XML text, so two
        ''' resources writing identical XML get the same CRC.
        ''' </summary>
        Public Function ComputeConfigurationCrc() As UInt32
            Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(GetConfigurationCrcData())
            Dim CRC As New Braretix.Shared.Encryption.CRC32
            Dim CRCArray() As Byte = CRC.ComputeHash(data)
            Return BinaryConverter.ToUInt32(CRCArray)
        End Function

        ''' <summary>
        ''' Performs the same write as GetConfigurationCrcData, but under the compilable monitor.
        ''' The two strings can differ only through code that checks IsComputingCompilableCrcData or
        ''' IsComputingConfigurationCrcData during the write. The method is Private and reachable
        ''' from outside only through the interface.
        ''' </summary>
        Private Function GetCompilableCrcData() As String Implements ISmartSenseCompilableCrcDataProvider.GetCompilableCrcData
            Using New Braretix.Shared.Runtime.ConcurrentExecutionScope(CompilableDataXmlWrittingMonitor)
                Dim doc As New XmlDocument()
                ObjectXmlHelper.WriteToXmlNode(Me, doc)
                Return doc.InnerXml
            End Using
        End Function

        ''' <summary>
        ''' Same encode-hash-convert steps as ComputeConfigurationCrc, applied to the compilable
        ''' XML. Unlike that method it is Overridable, so a subclass may compute this CRC from other
        ''' data.
        ''' </summary>
        Public Overridable Function ComputeCompilationResultCrc() As UInt32
            Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(GetCompilableCrcData())
            Dim CRC As New Braretix.Shared.Encryption.CRC32
            Dim CRCArray() As Byte = CRC.ComputeHash(data)
            Return BinaryConverter.ToUInt32(CRCArray)
        End Function


#Region "Language related logic"

        ''' <summary>
        ''' Installs the necessary handlers to the event monitoring the language collection.
        ''' </summary>
        ''' <param name="languageCollection"></param>
        Private Sub RegisterLanguageCollection(languageCollection As ObjectPropertyContainerCollection(Of SmartSenseLanguageInfo))
            ' Inserting lets OnLanguageAdding cancel duplicates before they enter the collection.
            ' Inserted and Removed keep filter delegates and display lists in step. AddHandler
            ' attaches again on each call, so this is paired with UnregisterLanguageCollection
            ' whenever the Languages collection is replaced.
            AddHandler languageCollection.Inserting, AddressOf OnLanguageAdding
            AddHandler languageCollection.Inserted, AddressOf OnLanguageAdded
            AddHandler languageCollection.Removed, AddressOf OnLanguageRemoved

            ' Also need to assign the filtering delegate to every item within the collection.
            For Each lang As SmartSenseLanguageInfo In languageCollection
                ' Existing items get the filter as well, which matters for a collection that is
                ' swapped in whole rather than filled one insert at a time.
                lang.LanguagesFilterDelegate = AddressOf OnFilterLanguages
            Next
        End Sub

        ''' <summary>
        ''' Removes the handlers associated with the modifications made to the language collection.
        ''' </summary>
        ''' <param name="languageCollection"></param>
        Private Sub UnregisterLanguageCollection(languageCollection As ObjectPropertyContainerCollection(Of SmartSenseLanguageInfo))
            ' RemoveHandler with the same AddressOf targets detaches exactly the delegates that
            ' RegisterLanguageCollection attached.
            RemoveHandler languageCollection.Inserting, AddressOf OnLanguageAdding
            RemoveHandler languageCollection.Inserted, AddressOf OnLanguageAdded
            RemoveHandler languageCollection.Removed, AddressOf OnLanguageRemoved

            ' Also need to remove the filtering delegate from every item within the collection.
            For Each lang As SmartSenseLanguageInfo In languageCollection
                lang.LanguagesFilterDelegate = Nothing
            Next
        End Sub

        ''' <summary>
        ''' Cancels an insertion whose Name equals, ignoring case, the Name of any existing entry.
        ''' For example, with "English" present, adding "english" sets e.Cancel. The check is
        ''' skipped during deserialization, so saved collections load unchanged.
        ''' </summary>
        Private Sub OnLanguageAdding(sender As Object, e As CancelPowerListEventArgs(Of SmartSenseLanguageInfo))
            ' Prevent the component from adding a new element if another element written in the same
            ' language already exist...
            If Not Me.InDeserializationProcess Then

                Try
                    ' The flag is held True during the scan, so any change event fired in the
                    ' meantime skips the refresh block in OnResourcePropertyChanged.
                    m_ManualChange = True

                    For Each lang As SmartSenseLanguageInfo In Languages.Value
                        If String.Equals(lang.Name.Value, e.Element.Name.Value, StringComparison.InvariantCultureIgnoreCase) Then
                            ' The element already exist, prevent the component from being added...
                            e.Cancel = True
                            Exit For
                        End If
                    Next
                Finally
                    m_ManualChange = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Runs after a successful insert. The new entry receives the filter delegate, and the
        ''' default-language choices are announced again so that they include it.
        ''' </summary>
        Private Sub OnLanguageAdded(sender As Object, e As PowerListEventArgs(Of SmartSenseLanguageInfo))
            ' Assign the filtering delegate to limit the number of language which may be increased.
            m_ManualChange = True
            Try
                e.Element.LanguagesFilterDelegate = AddressOf OnFilterLanguages
                ' Need to refresh the list of selected languages.
                RefreshDefaultLanguages()
            Finally
                m_ManualChange = False
            End Try
        End Sub

        ''' <summary>
        ''' After a removal, the entry drops its filter delegate. Both lists are refreshed because
        ''' the removed language must leave the default-language choices and may be offered again in
        ''' the other entries' dropdowns.
        ''' </summary>
        Private Sub OnLanguageRemoved(sender As Object, e As PowerListEventArgs(Of SmartSenseLanguageInfo))
            m_ManualChange = True
            Try
                e.Element.LanguagesFilterDelegate = Nothing
                ' Need to refresh the list of selected languages.
                RefreshDefaultLanguages()

                ' Need to refresh the list of available languages.
                RefreshAvailableLanguages()
            Finally
                m_ManualChange = False
            End Try
        End Sub

        ''' <summary>
        ''' Edits allLanguages in place for one entry's dropdown. Every option whose name matches,
        ''' ignoring case, the display name of another entry is removed, while the entry's own
        ''' current language stays. Example: with entries English and French, opening French's
        ''' dropdown on English, French and German leaves French and German. Matches are gathered
        ''' first, because removing items from a List while enumerating it throws.
        ''' </summary>
        Private Sub OnFilterLanguages(ByVal allLanguages As List(Of PropertyEnumMember), ByVal currentlySelectedLanguage As SmartSenseLanguageInfo)

            ' Allow to remove from the list the already used languages at the moment the DropDown is displayed.
            Dim removedLanguages As New List(Of PropertyEnumMember)
            For Each lang As PropertyEnumMember In allLanguages
                For Each compLang As SmartSenseLanguageInfo In Languages.Value
                    If Not compLang.DisplayName.Equals(currentlySelectedLanguage.DisplayName) AndAlso lang.Name.Equals(compLang.DisplayName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                        removedLanguages.Add(lang)
                    End If
                Next
            Next

            ' Remove the found elements from the enumerations.
            For Each lang As PropertyEnumMember In removedLanguages
                allLanguages.Remove(lang)
            Next

        End Sub

        ''' <summary>
        ''' Retrieve the selected languages.
        ''' </summary>
        ''' <returns>The list of selected languages.</returns>
        Protected Function GetSelectedLanguages() As List(Of PropertyEnumMember)
            ' The index counts only entries with a non-empty display name, so the indexes stay
            ' contiguous. Entries English, empty and French give 0 for English and 1 for French,
            ' and an empty collection gives an empty list.
            Dim selectedLanguages As New List(Of PropertyEnumMember)
            Dim index As Integer = 0
            For Each lang As SmartSenseLanguageInfo In Languages.Value
                If Not lang.DisplayName.Value = String.Empty Then
                    selectedLanguages.Add(New PropertyEnumMember(index, lang.DisplayName.Value))

                    index += 1
                End If
            Next

            Return selectedLanguages
        End Function

        ''' <summary>
        ''' Sets the validation attribute of the Languages manageable collection.
        ''' </summary>
        Private Sub SetLanguagesCollectionMaxCount()
            ' Sets MaxCount to the number of available language files, capped at 5 and raised to
            ' MinCount when lower. For example, 8 files give 5, 3 files give 3, and 0 files give 1
            ' with the MinCount of 1.
            Dim attrib As ManageableCollectionAttribute = Languages.GetAttribute(Of ManageableCollectionAttribute)(True)

            If 5 <= SmartSenseLanguageHelper.AllLanguageFiles.Count Then
                attrib.MaxCount = 5
            ElseIf SmartSenseLanguageHelper.AllLanguageFiles.Count < attrib.MinCount Then
                attrib.MaxCount = attrib.MinCount
            Else
                attrib.MaxCount = SmartSenseLanguageHelper.AllLanguageFiles.Count
            End If
        End Sub

        Private Function LanguageFilters() As String()
            Return New String() {"bacnetip"}
        End Function

        Private Sub RefreshDefaultLanguages()
            ' Dummy notification to refresh the possible values of the default language combobox.
            DefaultLanguage.NotifyValueChanged(DefaultLanguage, Nothing)
        End Sub

        ''' <summary>
        ''' Re-notifies every entry's DisplayName without changing it. Each entry's shown name and
        ''' filtered dropdown can then be read again after the collection has changed.
        ''' </summary>
        Private Sub RefreshAvailableLanguages()

            For Each lang As SmartSenseLanguageInfo In Languages.Value
                lang.DisplayName.NotifyValueChanged(lang.DisplayName, Nothing)
            Next
        End Sub

        ''' <summary>
        ''' Override: Do not perform the validation of a Reference Holder Object if the entity is "disabled"
        ''' </summary>
        ''' <param name="prop"></param>
        ''' <remarks></remarks>
        Public Overrides Sub ValidateProperty(prop As ObjectProperty)

            ' Passes a null prop or a value that is not a reference holder straight to the base. A
            ' reference holder goes to the base only when PropertyValidatorsEnabled is True and
            ' its ReferenceManagementEnabledProperty is True. So the system holders, disabled in
            ' InitializeProperties, are not validated until AssignSystemValues enables them.
            If prop Is Nothing _
                OrElse Not TypeOf prop.Value Is ISmartSenseReferenceHolder _
                OrElse (PropertyValidatorsEnabled _
                AndAlso CType(prop.Value, ISmartSenseReferenceHolder).ReferenceManagementEnabledProperty.Value) Then

                MyBase.ValidateProperty(prop)
            End If

        End Sub

#End Region

#Region "SmartSense custom enumerations"

        ''' <summary>
        ''' Gets the enum definition for the rolling timeout.
        ''' </summary>
        ''' <returns>The list of values.</returns>
        Protected Function OnQuerySmartSenseRollingTimeout() As List(Of PropertyEnumMember)
            ' The list is built once from OnQuerySmartSenseTimeout into a Shared cache used by
            ' every instance and subclass. Each call returns a copy, so a caller that edits the
            ' returned list cannot alter the cache.
            If _RollingTimeouts Is Nothing Then
                _RollingTimeouts = New List(Of PropertyEnumMember)(OnQuerySmartSenseTimeout(RollingTimeout))
            End If
            Return New List(Of PropertyEnumMember)(_RollingTimeouts)
        End Function
        Private Shared _RollingTimeouts As List(Of PropertyEnumMember)

        ''' <summary>
        ''' Gets the enum definition for the edition timeout.
        ''' </summary>
        ''' <returns>The list of values.</returns>
        Protected Function OnQuerySmartSenseEditionTimeout() As List(Of PropertyEnumMember)
            ' Same caching pattern, with the edition range of keys 5 to 60.
            If _EditionTimeouts Is Nothing Then
                _EditionTimeouts = New List(Of PropertyEnumMember)(OnQuerySmartSenseTimeout(EditionTimeout))
            End If
            Return New List(Of PropertyEnumMember)(_EditionTimeouts)
        End Function
        Private Shared _EditionTimeouts As List(Of PropertyEnumMember)

        ''' <summary>
        ''' Gets the enum definition for the session timeout.
        ''' </summary>
        ''' <returns>The list of values.</returns>
        Protected Function OnQuerySmartSenseSessionTimeout() As List(Of PropertyEnumMember)
            ' Same caching pattern, with the session range of keys 5 to 60, kept in its own Shared
            ' field.
            If _SessionTimeouts Is Nothing Then
                _SessionTimeouts = New List(Of PropertyEnumMember)(OnQuerySmartSenseTimeout(SessionTimeout))
            End If
            Return New List(Of PropertyEnumMember)(_SessionTimeouts)
        End Function
        Private Shared _SessionTimeouts As List(Of PropertyEnumMember)

        ''' <summary>
        ''' Gets the enum definition for the screen timeout.
        ''' </summary>
        ''' <returns>The list of values.</returns>
        Protected Function OnQuerySmartSenseScreenTimeout() As List(Of PropertyEnumMember)
            ' Same caching pattern, holding only the six exact screen keys.
            If _ScreenTimeouts Is Nothing Then
                _ScreenTimeouts = New List(Of PropertyEnumMember)(OnQuerySmartSenseTimeout(ScreenTimeout))
            End If
            Return New List(Of PropertyEnumMember)(_ScreenTimeouts)
        End Function
        Private Shared _ScreenTimeouts As List(Of PropertyEnumMember)

        ''' <summary>
        ''' Gets the enum definition for the specified timeout.
        ''' </summary>
        ''' <returns>The list of values.</returns>
        Private Function OnQuerySmartSenseTimeout(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)

            ' Walks every SmartSenseTimeout member as a key and description pair, in the order
            ' EnumTools returns them, and keeps those allowed for the given property.
            ' RollingTimeout keeps keys 1 to 15, EditionTimeout and SessionTimeout keep 5 to 60,
            ' and ScreenTimeout keeps only 60, 120, 300, 900, 1800 and 3600. Any other property,
            ' such as BLETimeout, matches no case and gets an empty list.
            Dim enumMembers As New List(Of PropertyEnumMember)
            For Each kvp As KeyValuePair(Of Long, String) In EnumTools.GetEnumMembersUsingDescription(GetType(SmartSenseTimeout))
                ' Select Case True runs the first Case whose expression is True, that is, the
                ' first property object the argument is identical to by reference.
                Select Case True
                    Case prop Is RollingTimeout
                        If kvp.Key >= 1 AndAlso kvp.Key <= 15 Then
                            enumMembers.Add(New PropertyEnumMember(kvp.Key, kvp.Value))
                        End If

                    Case prop Is EditionTimeout
                        If kvp.Key >= 5 AndAlso kvp.Key <= 60 Then
                            enumMembers.Add(New PropertyEnumMember(kvp.Key, kvp.Value))
                        End If

                    Case prop Is SessionTimeout
                        If kvp.Key >= 5 AndAlso kvp.Key <= 60 Then
                            enumMembers.Add(New PropertyEnumMember(kvp.Key, kvp.Value))
                        End If

                    Case prop Is ScreenTimeout
                        Select Case kvp.Key
                            Case 60, 120, 300, 900, 1800, 3600
                                enumMembers.Add(New PropertyEnumMember(kvp.Key, kvp.Value))
                        End Select
                End Select

            Next

            Return enumMembers
        End Function

#End Region

#Region "Enumerations and value holders management"

        ''' <summary>
        ''' Gets all the enumerations used by instances of this type.
        ''' </summary>
        ''' <returns>The list of enumerations used.</returns>
        Private Function GetUsedEnumerations() As List(Of Enumeration) Implements IEnumerationsUser.GetUsedEnumerations
            ' Gathers the enumerations behind every enumeration value reached through both direct
            ' and indirect holders. Holders whose value is not a SmartSenseEnumerationValue yield
            ' Nothing and are filtered out, and values without an enumeration are skipped.
            ' Duplicates are dropped by FullKey, ignoring case, keeping the first one seen.
            Dim enums As New List(Of Enumeration)

            ' Retrieve all the enumeration values.
            Dim enumValues As IEnumerable(Of SmartSenseEnumerationValue) = (From holder As SmartSenseValueHolder _
                                                                           In GetValueHolders(True) _
                                                                           Select v = holder.GetValue(Of SmartSenseEnumerationValue)() _
                                                                           Where v IsNot Nothing)

            ' ToList evaluates the query once before the loop begins.
            For Each value As SmartSenseEnumerationValue In enumValues.ToList()
                Dim enum_ As Enumeration = value.GetEnumeration()
                If enum_ IsNot Nothing Then
                    If enums.FirstOrDefault(Function(e) String.Equals(enum_.FullKey, e.FullKey, StringComparison.InvariantCultureIgnoreCase)) Is Nothing Then
                        enums.Add(enum_)
                    End If
                End If
            Next

            Return enums

        End Function

        ''' <summary>
        ''' Direct holders come first, followed by indirect ones when requested. In this class the
        ''' indirect list is empty, so the flag only matters for subclasses that override
        ''' GetIndirectValueHolders.
        ''' </summary>
        Public Function GetValueHolders(ByVal includeIndirect As Boolean) As List(Of SmartSenseValueHolder) Implements ISmartSenseValueHolderContainer.GetValueHolders

            ' Logically the papp itself cannot hold Value Holder properties. Its Remote Controls, Page Banks, .... can.

            Dim holders As List(Of SmartSenseValueHolder) = GetDirectValueHolders()
            If includeIndirect Then
                holders.AddRange(GetIndirectValueHolders())
            End If

            Return holders
        End Function

        ''' <summary>
        ''' Method used to retrieve direct value holders from this resource.
        ''' </summary>
        ''' <returns>A collection of value holders belonging directly to this resource.</returns>
        Protected Overridable Function GetDirectValueHolders() As List(Of SmartSenseValueHolder)

            ' Uses the same helper and True argument as the group definition, custom image, custom
            ' action and schedule lookups below. Each of them returns a new list.
            Return ObjectPropertyContainerHelper.GetContainersOfType(Of SmartSenseValueHolder)(Me, True).ToList()
        End Function

        ''' <summary>
        ''' Method used to retrieve non-direct value holders from this resource.
        ''' </summary>
        ''' <returns>A collection of value holders not belonging directly to this resource.</returns>
        Protected Overridable Function GetIndirectValueHolders() As List(Of SmartSenseValueHolder)
            ' Returns a new empty list on each call, so GetValueHolders can append it without
            ' sharing state.
            Return New List(Of SmartSenseValueHolder)()
        End Function

        Public Function GetGroupDefinitionHolders() As List(Of SmartSenseGroupDefinitionHolder)
            Return ObjectPropertyContainerHelper.GetContainersOfType(Of SmartSenseGroupDefinitionHolder)(Me, True).ToList()
        End Function

        Public Function GetCustomImageHolders() As List(Of SmartSenseCustomImageHolder)
            Return ObjectPropertyContainerHelper.GetContainersOfType(Of SmartSenseCustomImageHolder)(Me, True).ToList()
        End Function

        Public Sub FixCustomImageHolders()
            ' Runs FixCustomImageHolder on each holder in turn; the returned duplicates are
            ' discarded.
            For Each ch As SmartSenseCustomImageHolder In GetCustomImageHolders()
                FixCustomImageHolder(ch)
            Next
        End Sub

        ''' <summary>
        ''' Gives a holder its own copy of an image that more than one user shares. It returns
        ''' Nothing and changes nothing when the holder, its manager or its image is Nothing, or
        ''' when the image has at most one user. Otherwise the manager duplicates the image, the
        ''' holder is pointed at the copy's index and saved, and the copy is returned. For example,
        ''' a holder whose image has 3 users ends up on a new image.
        ''' </summary>
        Public Function FixCustomImageHolder(customImageHolder As SmartSenseCustomImageHolder) As SmartSenseCustomImage

            'custom image holder should not be managing the same image as another so we need to look at another instance of custom image
            Dim cm As SmartSenseCustomImageManager = customImageHolder?.CustomImageManager
            Dim customImage As SmartSenseCustomImage = customImageHolder?.GetCustomImage()
            Dim duplicateImage As SmartSenseCustomImage = Nothing
            If cm Is Nothing Then
                Return Nothing
            End If
            If customImage Is Nothing Then
                Return Nothing
            End If
            If customImage.Users.Count <= 1 Then
                Return Nothing
            End If
            duplicateImage = cm.DuplicateCustomImage(customImage)
            customImageHolder.ReferenceIndexProperty.Value = duplicateImage.Index
            customImageHolder.Save()
            Return duplicateImage
        End Function

        Public Function GetCustomActionHolders() As List(Of SmartSenseCustomActionHolder)
            Return ObjectPropertyContainerHelper.GetContainersOfType(Of SmartSenseCustomActionHolder)(Me, True).ToList()
        End Function

        Public Function GetScheduleHolders() As List(Of SmartSenseScheduleHolder)
            Return ObjectPropertyContainerHelper.GetContainersOfType(Of SmartSenseScheduleHolder)(Me, True).ToList()
        End Function

        Public Sub SuspendReferenceHolderObjectsUpdate()
            m_IsReferenceHolderObjectsUpdateSuspended = True
        End Sub
        Public Sub ResumeReferenceHolderObjectsUpdate()
            m_IsReferenceHolderObjectsUpdateSuspended = False
        End Sub
        Protected Function IsReferenceHolderObjectsUpdateSuspended() As Boolean
            Return m_IsReferenceHolderObjectsUpdateSuspended
        End Function

#End Region

#Region "clone implementation"
        ''' <summary>
        ''' ICloneable.Clone forwards to the typed Clone, so overrides of Clone also apply to
        ''' untyped cloning.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Me.Clone()
        End Function
        Public Overridable Function Clone() As SmartSenseConfigurationResource
            ' Creates a blank resource through the resource manager, then copies this resource's
            ' state into it with CopyTo. MyBase.GetType() still returns the runtime type, so a
            ' subclass clones into its own type.
            Dim clonedResource As SmartSenseConfigurationResource = CType(MyBase.ResourceManager.CreateNextResource(MyBase.GetType(), Nothing, String.Empty, True, 0, 0), SmartSenseConfigurationResource)
            Me.CopyTo(clonedResource)
            Return clonedResource
        End Function


#End Region
    End Class
End Namespace
