' Defines the editable settings of a sensor-panel resource as a set of typed properties, grouped
' by feature: lights, temperature, fan, HVAC, sunblinds, humidity, CO2, images, menu, schedules
' and options. Each getter does no work of its own: it looks up an entry in the Properties
' collection under a string key equal to its own name and casts it to the expected wrapper type.
' The attributes on each getter tell the property grid the category, label and default, and
' whether the entry is shown or hidden. Value holders marked MergeInParent and hidden from
' browsing are edited through their parent rather than as separate rows. For binary serialization,
' GetObjectData first writes the base data and then flattens the auto value registration map into
' indexed entries.
Option Strict On
Option Explicit On
Option Infer Off

Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.ObjectWrite.Xml.ObjectSettingsXmlWriters
Imports Braretix.Network
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared
Imports Braretix.Shared.CustomAttributes
Imports Braretix.Shared.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Applications
Imports System.Runtime.Serialization
Imports Braretix.Shared.Tasks
Imports Braretix.Gpl.Info

Namespace Model.Configuration.IP.SmartSense.Default
  ''' <summary>
  ''' Describe the configuration functionalities of a SmartSense resource.
  ''' </summary>
  ''' <remarks>Not localized</remarks>
  <Serializable(), DescriptionAttribute("Configuration"), SmartSenseDefaultConfigurationResource(True)> _
  <DefaultResourceMode(ResourceMode.Standalone)> _
  <ResourceConfigurationInfo("SmartSenseSimpleConfiguration")> _
  <ResourceBlockInfo(GetType(Shapes.Blocks.IP.SmartSense.SmartSenseModule))> _
  <ObjectXmlWriter(GetType(SmartSenseConfigurationResourceXmlWriter))> _
  Partial Public Class SmartSenseSimpleConfigurationResource
    Inherits SmartSenseConfigurationResource

#Region "Read only fields"
    ''' <summary>
    ''' Regroup increment step
    ''' </summary>
    ''' <remarks>The increment step value is depending on supported ranges. Each range has up to 15 increment steps.</remarks>
    <NonSerialized()> Private Shared _IncrementSteps As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double)() From {{0, 1}, {1, 1.25}, {2, 2}, {3, 2.5}, {4, 3.33}, {5, 5}, {6, 6.66}, {7, 10}, {8, 12.5}, {9, 20}, {10, 25}, {11, 33.33}, {12, 50}, {13, 66.66}, {14, 100}}
#End Region

#Region "Member fields"
    ''' <summary>
    ''' Not serialized, so every instance, including a deserialized one, starts with False here.
    ''' </summary>
    <NonSerialized()> Private m_ManualChange As Boolean
    ''' <summary>
    ''' Derived classes can read this through InitializingNewResource, which has no setter.
    ''' </summary>
    <NonSerialized()> Private m_InitializingNewResource As Boolean
    ''' <summary>
    ''' Read and written through the protected CreatingAutoValue property.
    ''' </summary>
    <NonSerialized()> Private m_CreatingAutoValue As Boolean
    ''' <summary>
    ''' Keyed by holder instance, so lookups use the holder's own equality. It is created inline,
    ''' but the getter below still guards against Nothing.
    ''' </summary>
    <NonSerialized()> Private m_ValueHolderAutoValueRegistrationInfos As New Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo)()
    ''' <summary>
    ''' Not serialized, so it is False after construction and after deserialization.
    ''' </summary>
    <NonSerialized()> Private m_NeedToFixTemperatureSetpointAutoMode As Boolean

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal index As Integer)
      ' The index reaches the base class. SummarizedObjectIdentification turns Index into a
      ' one-based label.
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      ' This is the deserialization constructor of the ISerializable pattern, and it passes info
      ' to the base class. VB runs field initializers right after MyBase.New, so the NonSerialized
      ' fields get fresh values here.
      MyBase.New(info, context)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Default custom image bitmap
    ''' </summary>
    Public Shared ReadOnly Property DefaultCustomImageBitmap() As Drawing.Bitmap
      Get
        ' Shared, so every instance gets whatever OdmInfo returns for the custom image; no
        ' per-resource image is stored here.
        Return Odm.OdmInfo.SmartSenseCustomImage
      End Get
    End Property

    ''' <summary>
    ''' Default logo bitmap
    ''' </summary>
    Public Shared ReadOnly Property DefaultLogoBitmap() As Drawing.Bitmap
      Get
        ' Same pattern as DefaultCustomImageBitmap, but for the logo entry of OdmInfo.
        Return Odm.OdmInfo.SmartSenseCompanyLogo
      End Get
    End Property

    ''' <summary>
    ''' Key: ValueHolder.
    ''' Value: auto value registration info for this <see cref="SmartSenseEntityValueHolder"/>.
    ''' </summary>
    ''' <remarks>We can't serialize ValueHolder because it is IDisposable. So, we encapsulate the values in a <see cref="SmartSenseAutoValueRegistrationInfo"/></remarks>
    Protected ReadOnly Property ValueHolderAutoValueRegistrationInfos() As Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo)
      Get
        ' The inline initializer runs only after the base constructor returns. Any access made
        ' from the base constructor, for example through an overridden member, would find the
        ' field still Nothing, and this check covers that case.
        If m_ValueHolderAutoValueRegistrationInfos Is Nothing Then
          m_ValueHolderAutoValueRegistrationInfos = New Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo)()
        End If

        ' Callers get the live dictionary, not a copy, so adding or removing entries changes what
        ' GetObjectData writes.
        Return m_ValueHolderAutoValueRegistrationInfos
      End Get
    End Property

    ''' <summary>
    ''' Creating Auto Value
    ''' </summary>
    Protected Property CreatingAutoValue() As Boolean
      Get
        ' A plain flag with no side effects; setting it does not start or stop anything by itself.
        Return m_CreatingAutoValue
      End Get
      Set(ByVal value As Boolean)
        m_CreatingAutoValue = value
      End Set
    End Property

    ''' <summary>
    ''' Initializing a new Resource
    ''' </summary>
    Protected ReadOnly Property InitializingNewResource() As Boolean
      Get
        ' Read-only to derived classes; nothing in this class sets the backing field.
        Return m_InitializingNewResource
      End Get
    End Property
#End Region

#Region "Overrides"
    ''' <summary>
    ''' The override returns the base value unchanged, and it exists only to carry Browsable(False),
    ''' which hides the description row from the property grid.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides ReadOnly Property ObjectDescription() As ReflectionMemberProperty(Of String)
      Get
        Return MyBase.ObjectDescription
      End Get
    End Property

    ''' <summary>
    ''' Summary view
    ''' </summary>
    Public Overrides ReadOnly Property SummarizedObjectIdentification() As String
      Get
        ' Index is taken as zero-based and concatenated as text. For example, Index 0 gives "BSC1"
        ' and Index 4 gives "BSC5".
        Return "BSC" & (Index + 1)
      End Get
    End Property

#End Region

#Region "Lights"

    ''' <summary>
    ''' Every getter below looks up an entry by a string key that must match the property name
    ''' exactly. Renaming a property without renaming its key breaks the lookup. An entry of another
    ''' type makes CType throw InvalidCastException.
    ''' </summary>
    <Category("Lights")> _
    <DisplayNameAttribute("Show lights")> _
    <DefaultValue(True)> _
    Public ReadOnly Property ShowLight() As GenericProperty(Of Boolean)
      Get
        ' DefaultValue(True) only tells designers which value counts as default, for bold display
        ' and reset. It does not put True into the entry.
        Return CType(Properties("ShowLight"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Filed under "General", not "Lights", even though it sits in this region, so the grid lists
    ''' it with the general settings.
    ''' </summary>
    <Category("General")> _
    <DisplayNameAttribute("Use summary view")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowSummary() As GenericProperty(Of Boolean)
      Get
        Return CType(Properties("ShowSummary"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Hidden from the grid and merged into its parent, so the group definition is edited through
    ''' the owning resource's editor rather than as its own row.
    ''' </summary>
    <Category("Lights")> _
    <DisplayNameAttribute("Lights definition")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property LightGroupDefinition() As GenericProperty(Of SmartSenseEntityGroupDefinitionHolder)
      Get
        ' Returns the wrapper, not the group definition; callers read the holder from the wrapper
        ' themselves.
        Return CType(Properties("LightGroupDefinition"), GenericProperty(Of SmartSenseEntityGroupDefinitionHolder))
      End Get
    End Property

#End Region

#Region "Temperature"
    ''' <summary>
    ''' Controls only whether the ambient temperature is shown. The reading itself comes from
    ''' TemperatureValue.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Show ambient temperature")> _
    <DefaultValue(True)> _
    Public ReadOnly Property ShowTemperature() As GenericProperty(Of Boolean)
      Get
        Return CType(Properties("ShowTemperature"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Like the other value holders here, this one is hidden and merged into the parent editor.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Temperature")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property TemperatureValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Cast to the SmartSenseEntityValueHolder wrapper, the same type used by every value
        ' holder entry in this class.
        Return CType(Properties("TemperatureValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Marked Operational(False) and shown as a plain number. Its default of 1 decimal differs from
    ''' the 0 used for humidity and CO2.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Decimals")> _
    <DefaultValue(1)> _
    <ValueRepresentationAttribute(ValueRepresentation.Number)> _
    <Operational(False)> _
    Public ReadOnly Property TemperaturePrecision() As GenericProperty(Of Integer)
      Get
        ' Returns an integer wrapper. Nothing here limits the value, so any range check lives
        ' outside this getter.
        Return CType(Properties("TemperaturePrecision"), GenericProperty(Of Integer))
      End Get
    End Property

    ''' <summary>
    ''' Toggles the setpoint display separately from ShowTemperature, so either can be shown without
    ''' the other.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Show temperature setpoint")> _
    <DefaultValue(True)> _
    Public ReadOnly Property ShowTemperatureSetpoint() As GenericProperty(Of Boolean)
      Get
        Return CType(Properties("ShowTemperatureSetpoint"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Default False, whereas FanSpeedSupportAutoMode defaults to True.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Support auto mode")> _
    <DefaultValue(False)> _
    Public ReadOnly Property TemperatureSetpointSupportAutoMode() As GenericProperty(Of Boolean)
      Get
        ' Read straight from the Properties collection; this class stores no separate copy of the
        ' flag.
        Return CType(Properties("TemperatureSetpointSupportAutoMode"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' TemperatureSetpointValue and TemperatureSetpointFeedbackValue are separate holders, so the
    ''' value written and the value read back can be set up on their own.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Setpoint")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property TemperatureSetpointValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Same string-key lookup as the other holders; the key must stay
        ' "TemperatureSetpointValue".
        Return CType(Properties("TemperatureSetpointValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' The feedback counterpart of TemperatureSetpointValue, stored under its own key.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Setpoint feedback")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property TemperatureSetpointFeedbackValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Cast to SmartSenseEntityValueHolder like the setpoint holder above.
        Return CType(Properties("TemperatureSetpointFeedbackValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Hidden and merged, with no Show flag of its own in this class.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Heating/Cooling")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property HeatingCoolingValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "HeatingCoolingValue".
        Return CType(Properties("HeatingCoolingValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Overridable, so derived resources can supply a different entry or different attributes. The
    ''' default is SmartSenseLimitMode.Absolute.
    ''' </summary>
    <Category("Temperature")> _
    <DefaultValue(SmartSenseLimitMode.Absolute)> _
    <DisplayNameAttribute("Setpoint mode")> _
    Public Overridable ReadOnly Property TemperatureSetpointLimitMode() As GenericProperty(Of SmartSenseLimitMode)
      Get
        ' The mode stored here goes with either the min/max pair or the relative value below.
        Return CType(Properties("TemperatureSetpointLimitMode"), GenericProperty(Of SmartSenseLimitMode))
      End Get
    End Property

    ''' <summary>
    ''' A PropertyWithUnits(Of Single) with no DefaultValue attribute, so the grid shows no default
    ''' for it.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Minimum value")> _
    Public ReadOnly Property TemperatureSetpointLimitRangeMinValue() As PropertyWithUnits(Of Single)
      Get
        ' Read under the key "TemperatureSetpointLimitRangeMinValue"; pairs with the maximum
        ' below.
        Return CType(Properties("TemperatureSetpointLimitRangeMinValue"), PropertyWithUnits(Of Single))
      End Get
    End Property

    ''' <summary>
    ''' Nothing in this class checks that it stays at or above the minimum.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Maximum value")> _
    Public ReadOnly Property TemperatureSetpointLimitRangeMaxValue() As PropertyWithUnits(Of Single)
      Get
        ' Read under the key "TemperatureSetpointLimitRangeMaxValue".
        Return CType(Properties("TemperatureSetpointLimitRangeMaxValue"), PropertyWithUnits(Of Single))
      End Get
    End Property

    ''' <summary>
    ''' Marked Operational(False), with a designer default of 3 in the entry's units.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Relative (+/-)")> _
    <DefaultValue(3)> _
    <Operational(False)> _
    Public ReadOnly Property TemperatureSetpointLimitRelativeValue() As PropertyWithUnits(Of Single)
      Get
        ' Like the range values, it is a PropertyWithUnits(Of Single), not a plain number.
        Return CType(Properties("TemperatureSetpointLimitRelativeValue"), PropertyWithUnits(Of Single))
      End Get
    End Property

    ''' <summary>
    ''' Has no DefaultValue attribute, so the grid shows no default.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Default setpoint")> _
    Public ReadOnly Property TemperatureSetpointDefault() As PropertyWithUnits(Of Single)
      Get
        ' Read under the key "TemperatureSetpointDefault".
        Return CType(Properties("TemperatureSetpointDefault"), PropertyWithUnits(Of Single))
      End Get
    End Property

    ''' <summary>
    ''' The allowed choices come from a method named by the string
    ''' "OnQueryTemperatureSetpoinIncrements". That name must match the provider method exactly as
    ''' spelled, or the grid cannot list the values. The designer default is 5.
    ''' </summary>
    <Category("Temperature")> _
    <DisplayNameAttribute("Increment (+/-)")> _
    <DefaultValue(5)> _
    <CustomEnumProviderAttribute("OnQueryTemperatureSetpoinIncrements", False)> _
    <ValueRepresentationAttribute(ValueRepresentation.Number)> _
    Public ReadOnly Property TemperatureSetpointIncrement() As GenericProperty(Of Integer)
      Get
        ' Stored as an integer choice, not as a step size.
        Return CType(Properties("TemperatureSetpointIncrement"), GenericProperty(Of Integer))
      End Get
    End Property
#End Region

#Region "Fan"
    ''' <summary>
    ''' Fan speed is off by default, unlike the temperature displays.
    ''' </summary>
    <Category("Fan")> _
    <DisplayNameAttribute("Show fan speed")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowFanSpeed() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowFanSpeed".
        Return CType(Properties("ShowFanSpeed"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Default True, the opposite of the temperature setpoint auto-mode default.
    ''' </summary>
    <Category("Fan")> _
    <DisplayNameAttribute("Support auto mode")> _
    <DefaultValue(True)> _
    Public ReadOnly Property FanSpeedSupportAutoMode() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "FanSpeedSupportAutoMode".
        Return CType(Properties("FanSpeedSupportAutoMode"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' The choices come from the "OnQueryFanSpeedModes" provider. The mode is also marked
    ''' ResourceDrivenUserTrigger(True). Three holder pairs follow, one per fan style: OnOff, Level
    ''' and Analog.
    ''' </summary>
    <Category("Fan")> _
    <DisplayNameAttribute("Fan speed mode")> _
    <DefaultValue(SmartSenseFanSpeedMode.OnOff)> _
    <CustomEnumProviderAttribute("OnQueryFanSpeedModes", False)> _
    <ValueRepresentationAttribute(ValueRepresentation.Number)> _
    <ResourceDrivenUserTrigger(True)> _
    Public ReadOnly Property FanSpeedMode() As GenericProperty(Of SmartSenseFanSpeedMode)
      Get
        ' Stored as SmartSenseFanSpeedMode and shown as a number. The default is
        ' SmartSenseFanSpeedMode.OnOff.
        Return CType(Properties("FanSpeedMode"), GenericProperty(Of SmartSenseFanSpeedMode))
      End Get
    End Property

    ''' <summary>
    ''' The OnOff pair is marked Operational(False).
    ''' </summary>
    <Category("Fan")> _
    <DisplayNameAttribute("Fan speed")> _
    <MergeInParentAttribute(True)> _
    <Operational(False)> _
    <Browsable(False)> _
    Public ReadOnly Property FanSpeedOnOffValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Shares the display name "Fan speed" with the Level and Analog holders. Only the key
        ' tells them apart.
        Return CType(Properties("FanSpeedOnOffValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Feedback holder for the OnOff style, also Operational(False).
    ''' </summary>
    <Category("Fan")> _
    <DisplayNameAttribute("Fan speed feedback")> _
    <MergeInParentAttribute(True)> _
    <Operational(False)> _
    <Browsable(False)> _
    Public ReadOnly Property FanSpeedOnOffFeedbackValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "FanSpeedOnOffFeedbackValue".
        Return CType(Properties("FanSpeedOnOffFeedbackValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' The Level pair is the only fan pair marked Operational(True).
    ''' </summary>
    <Category("Fan")> _
    <DisplayNameAttribute("Fan speed")> _
    <MergeInParentAttribute(True)> _
    <Operational(True)> _
    <Browsable(False)> _
    Public ReadOnly Property FanSpeedLevelValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "FanSpeedLevelValue".
        Return CType(Properties("FanSpeedLevelValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Feedback holder for the Level style, Operational(True) like its value holder.
    ''' </summary>
    <Category("Fan")> _
    <DisplayNameAttribute("Fan speed feedback")> _
    <MergeInParentAttribute(True)> _
    <Operational(True)> _
    <Browsable(False)> _
    Public ReadOnly Property FanSpeedLevelFeedbackValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "FanSpeedLevelFeedbackValue".
        Return CType(Properties("FanSpeedLevelFeedbackValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' The Analog pair is Operational(False), the same as OnOff.
    ''' </summary>
    <Category("Fan")> _
    <DisplayNameAttribute("Fan speed")> _
    <MergeInParentAttribute(True)> _
    <Operational(False)> _
    <Browsable(False)> _
    Public ReadOnly Property FanSpeedAnalogValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "FanSpeedAnalogValue".
        Return CType(Properties("FanSpeedAnalogValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Feedback holder for the Analog style.
    ''' </summary>
    <Category("Fan")> _
    <DisplayNameAttribute("Fan speed feedback")> _
    <MergeInParentAttribute(True)> _
    <Operational(False)> _
    <Browsable(False)> _
    Public ReadOnly Property FanSpeedAnalogFeedbackValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "FanSpeedAnalogFeedbackValue".
        Return CType(Properties("FanSpeedAnalogFeedbackValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property
#End Region

#Region "HVAC"
    ''' <summary>
    ''' HVAC mode display is off by default.
    ''' </summary>
    <Category("HVAC")> _
    <DisplayNameAttribute("Show HVAC mode")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowHvacMode() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowHvacMode".
        Return CType(Properties("ShowHvacMode"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Default True; a plain flag with no logic attached in this class.
    ''' </summary>
    <Category("HVAC")> _
    <DisplayNameAttribute("Support eco mode")> _
    <DefaultValue(True)> _
    Public ReadOnly Property HvacModeSupportEcoMode() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "HvacModeSupportEcoMode".
        Return CType(Properties("HvacModeSupportEcoMode"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Marked Operational(True). It is a single holder with no separate feedback holder.
    ''' </summary>
    <Category("HVAC")> _
    <DisplayNameAttribute("HVAC mode")> _
    <MergeInParentAttribute(True)> _
    <Operational(True)> _
    <Browsable(False)> _
    Public ReadOnly Property HvacModeValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "HvacModeValue".
        Return CType(Properties("HvacModeValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property
#End Region

#Region "Sunblinds"
    ''' <summary>
    ''' Sunblinds display is off by default.
    ''' </summary>
    <Category("Sunblinds")> _
    <DisplayNameAttribute("Show sunblinds")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowSunblind() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowSunblind".
        Return CType(Properties("ShowSunblind"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Like the lights, sunblinds are kept as a group definition rather than a single value holder.
    ''' </summary>
    <Category("Sunblinds")> _
    <DisplayNameAttribute("Sunblinds definition")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property SunblindGroupDefinition() As GenericProperty(Of SmartSenseEntityGroupDefinitionHolder)
      Get
        ' Read under the key "SunblindGroupDefinition".
        Return CType(Properties("SunblindGroupDefinition"), GenericProperty(Of SmartSenseEntityGroupDefinitionHolder))
      End Get
    End Property
#End Region

#Region "Humidity"
    ''' <summary>
    ''' Uses DisplayName, which is the same attribute as DisplayNameAttribute elsewhere in this
    ''' class.
    ''' </summary>
    <Category("Humidity")> _
    <DisplayName("Show humidity")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowHumidity() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowHumidity".
        Return CType(Properties("ShowHumidity"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Hidden and merged into the parent editor.
    ''' </summary>
    <Category("Humidity")> _
    <DisplayName("Humidity")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property HumidityValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "HumidityValue".
        Return CType(Properties("HumidityValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Hidden from the grid, unlike TemperaturePrecision and Co2Precision, so its value changes
    ''' only through code.
    ''' </summary>
    <Browsable(False)> _
    <Category("Humidity")> _
    <DisplayName("Decimals")> _
    <DefaultValue(0)> _
    <ValueRepresentationAttribute(ValueRepresentation.Number)> _
    Public ReadOnly Property HumidityPrecision() As GenericProperty(Of Integer)
      Get
        ' Read under the key "HumidityPrecision".
        Return CType(Properties("HumidityPrecision"), GenericProperty(Of Integer))
      End Get
    End Property
#End Region

#Region "CO2"
    ''' <summary>
    ''' CO2 display is off by default.
    ''' </summary>
    <Category("CO2")> _
    <DisplayName("Show CO2")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowCo2() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowCo2".
        Return CType(Properties("ShowCo2"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Hidden and merged into the parent editor.
    ''' </summary>
    <Category("CO2")> _
    <DisplayName("CO2")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property Co2Value() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "Co2Value".
        Return CType(Properties("Co2Value"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Operational(False), with a designer default of 0 decimals.
    ''' </summary>
    <Category("CO2")> _
    <DisplayName("Decimals")> _
    <DefaultValue(0)> _
    <ValueRepresentationAttribute(ValueRepresentation.Number)> _
    <Operational(False)> _
    Public ReadOnly Property Co2Precision() As GenericProperty(Of Integer)
      Get
        ' Read under the key "Co2Precision".
        Return CType(Properties("Co2Precision"), GenericProperty(Of Integer))
      End Get
    End Property
#End Region

#Region "Image"
    ''' <summary>
    ''' DefaultCustomImageBitmap gives the shared fallback bitmap for this image.
    ''' </summary>
    <Category("Image")> _
    <DisplayName("Show custom image")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowCustomImage() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowCustomImage".
        Return CType(Properties("ShowCustomImage"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Held as a SmartSenseEntityCustomImageHolder, the same holder type the logo uses.
    ''' </summary>
    <Category("Image")> _
    <DisplayName("Custom image")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property CustomImage() As GenericProperty(Of SmartSenseEntityCustomImageHolder)
      Get
        ' Read under the key "CustomImage".
        Return CType(Properties("CustomImage"), GenericProperty(Of SmartSenseEntityCustomImageHolder))
      End Get
    End Property
#End Region

#Region "Menu"
    ''' <summary>
    ''' The display name is "Use custom logo", but the key is "ShowLogo". Code must use the key.
    ''' </summary>
    <Category("Menu")> _
    <DisplayName("Use custom logo")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowLogo() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowLogo".
        Return CType(Properties("ShowLogo"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' DefaultLogoBitmap gives the shared fallback bitmap for the logo.
    ''' </summary>
    <Category("Menu")> _
    <DisplayName("Logo")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property Logo() As GenericProperty(Of SmartSenseEntityCustomImageHolder)
      Get
        ' Read under the key "Logo".
        Return CType(Properties("Logo"), GenericProperty(Of SmartSenseEntityCustomImageHolder))
      End Get
    End Property

    ''' <summary>
    ''' Overridable and hidden from the grid, so only code or a derived class exposes it.
    ''' </summary>
    <Browsable(False)> _
    <Category("Weather")> _
    <DisplayNameAttribute("Show weather")> _
    <DefaultValue(False)> _
    Public Overridable ReadOnly Property ShowWeather() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowWeather".
        Return CType(Properties("ShowWeather"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Hidden from the grid; the value can still be set through code.
    ''' </summary>
    <Browsable(False)> _
    <Category("Scenes")> _
    <DisplayName("Show scenes")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowScenes() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowScenes".
        Return CType(Properties("ShowScenes"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Visible in the grid, while the CustomActionComponent it toggles is hidden.
    ''' </summary>
    <Category("Custom actions")> _
    <DisplayName("Show custom actions")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowCustomActions() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowCustomActions".
        Return CType(Properties("ShowCustomActions"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Hidden, merged into the parent and Operational(False). Holds a component rather than a value
    ''' holder.
    ''' </summary>
    <Browsable(False)> _
    <Category("Custom actions")> _
    <MergeInParentAttribute(True)> _
    <Operational(False)> _
    Public ReadOnly Property CustomActionComponent() As GenericProperty(Of SmartSenseCustomActionComponent)
      Get
        ' Read under the key "CustomActionComponent".
        Return CType(Properties("CustomActionComponent"), GenericProperty(Of SmartSenseCustomActionComponent))
      End Get
    End Property

    ''' <summary>
    ''' Default True.
    ''' </summary>
    <Category("Menu")> _
    <DisplayName("Show my PERSONIFY")> _
    <DefaultValue(True)> _
    Public ReadOnly Property ShowPcaInfo() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowPcaInfo".
        Return CType(Properties("ShowPcaInfo"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Default True, like the other menu toggles except the logo.
    ''' </summary>
    <Category("Menu")> _
    <DisplayName("Show settings")> _
    <DefaultValue(True)> _
    Public ReadOnly Property ShowSettings() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowSettings".
        Return CType(Properties("ShowSettings"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Default True.
    ''' </summary>
    <Category("Menu")> _
    <DisplayName("Show technician mode")> _
    <DefaultValue(True)> _
    Public ReadOnly Property ShowTechnicianMenu() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowTechnicianMenu".
        Return CType(Properties("ShowTechnicianMenu"), GenericProperty(Of Boolean))
      End Get
    End Property

#End Region

#Region "Schedules"

    ''' <summary>
    ''' Visible in the grid, while the ScheduleComponent it toggles is hidden.
    ''' </summary>
    <Category("Schedules")> _
    <DisplayName("Show schedules")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowSchedules() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowSchedules".
        Return CType(Properties("ShowSchedules"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Hidden, merged and Operational(False), the same attribute set as CustomActionComponent.
    ''' </summary>
    <Browsable(False)> _
    <Category("Schedules")> _
    <MergeInParentAttribute(True)> _
    <Operational(False)> _
    Public ReadOnly Property ScheduleComponent() As GenericProperty(Of SmartSenseScheduleComponent)
      Get
        ' Read under the key "ScheduleComponent".
        Return CType(Properties("ScheduleComponent"), GenericProperty(Of SmartSenseScheduleComponent))
      End Get
    End Property

#End Region

#Region "Options"
    ''' <summary>
    ''' Default True, unlike the occupancy toggle.
    ''' </summary>
    <Category("Options")> _
    <DisplayNameAttribute("Show eco-vue")> _
    <DefaultValue(True)> _
    Public ReadOnly Property ShowEcoVue() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowEcoVue".
        Return CType(Properties("ShowEcoVue"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Hidden and merged into the parent editor.
    ''' </summary>
    <Category("Options")> _
    <DisplayNameAttribute("Eco-Vue")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property EcoVueValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "EcoVueValue".
        Return CType(Properties("EcoVueValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Occupancy display is off by default.
    ''' </summary>
    <Category("Options")> _
    <DisplayNameAttribute("Show occupancy")> _
    <DefaultValue(False)> _
    Public ReadOnly Property ShowOccupancy() As GenericProperty(Of Boolean)
      Get
        ' Read under the key "ShowOccupancy".
        Return CType(Properties("ShowOccupancy"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Hidden and merged into the parent editor.
    ''' </summary>
    <Category("Options")> _
    <DisplayNameAttribute("Occupancy")> _
    <MergeInParentAttribute(True)> _
    <Browsable(False)> _
    Public ReadOnly Property OccupancyValue() As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        ' Read under the key "OccupancyValue".
        Return CType(Properties("OccupancyValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property
#End Region

#Region "Device"


    ''' <summary>
    ''' Overridable, so a derived resource can report True; this class always reports False.
    ''' </summary>
    Public Overridable ReadOnly Property IsDeviceConfigurable() As Boolean
      Get
        ' A constant result that reads no state.
        Return False
      End Get
    End Property
#End Region

#Region "Methods"
#Region "Serialization"
    ''' <summary>
    ''' Adds the auto value registration map to what the base class writes. The map fields are
    ''' NonSerialized, so these explicit entries are the only way the map reaches the stream.
    ''' </summary>
    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      ' The base data is written first, so the "AutoValue" entry names must not clash with any
      ' name the base class uses.
      MyBase.GetObjectData(info, context)

      ' The count is written before the entries so a reader knows how many indexed triples to
      ' read. An empty map writes only a count of 0.
      info.AddValue("AutoValueCount", ValueHolderAutoValueRegistrationInfos.Count)
      ' Each entry gets the same suffix on all three of its names. For example, two entries
      ' produce AutoValueKey0, AutoValueValue0, AutoValueCrc0, then the same three names ending in
      ' 1.
      Dim counter As Integer = 0
      ' Goes through the property, not the field, so a map that is still Nothing is created empty
      ' rather than throwing.
      For Each kvp As KeyValuePair(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo) In ValueHolderAutoValueRegistrationInfos
        ' The holder object itself is added, so it goes through the formatter with its own
        ' serialization rules.
        info.AddValue("AutoValueKey" & counter, kvp.Key)
        ' The registration info is not added as an object. Only its ValueIndex and ValueCrc are
        ' stored.
        info.AddValue("AutoValueValue" & counter, kvp.Value.ValueIndex)
        ' Stored under the same counter as the key and index, which is what pairs the three values
        ' on the way back in.
        info.AddValue("AutoValueCrc" & counter, kvp.Value.ValueCrc)
        ' Goes up once per entry, so the suffixes run from 0 to count minus 1 with no gaps.
        counter += 1
      Next
    End Sub

#End Region
#End Region
  End Class
End Namespace
