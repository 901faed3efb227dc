' Models one input channel of an EnOcean wireless sensor as a BACnet input object (binary, analog
' or multi-state) whose properties are written to a device as a binary stream. The parent wireless
' module is found through the first relation in which this resource is the target. From the
' module's EEP value the input's profile description is loaded and the ORG byte is derived, and
' that byte decides whether the profile 2.0 property group or the profile 2.x groups go into the
' stream. The conversion type then picks the object type, the BACnet identifier, the display
' format and which 2.x sub-group is written. Property-change handling keeps multi-state alarm
' limits, fault and alarm state names and the COV increment unit in step, guarded by a shared flag
' against re-entry.
Imports System.ComponentModel
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.IO
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.CustomEnumerations
Imports System.Runtime.Serialization
Imports Braretix.Network.Data

Namespace Configuration.Bacnet
    ''' <summary>
    ''' The resource modes allow several instances, sharing, multiple indexes, inactive and dynamic
    ''' resources. Through its three interfaces the class also supplies an enumeration, state-text
    ''' bindings and alarm parameters.
    ''' </summary>
    <Serializable(),
        Description("Wireless Input"),
        IncludeInStatistics(True),
        DefaultResourceMode(ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic),
        ResourceConfigurationInfo("WirelessSensor")>
    Public Class BacnetWirelessInputResource
        Inherits BacnetObjectResource
        Implements IEnumerationResource, IStateTextEnumerationProvider, IBacnetAlarmParametersProvider

        ''' <summary>
        ''' Profile family chosen by GetProfileVersionFromORG: V2x for the three ORG values listed
        ''' there, V20 for every other value, including the default ORG of 0.
        ''' </summary>
        Public Enum EnOceanProfileVersion
            V20 = 0
            V2x = 1
        End Enum

#Region "Constants"

        ''' <summary>
        ''' Added to Index + 1 to form the BACnet instance number, so the input at index 4 gets
        ''' instance 1005.
        ''' </summary>
        Public Const ObjectInstanceIdOffset As Integer = 1000

        ''' <summary>
        ''' Marks that no state-text enumeration is bound to EnumID; it is the default set in
        ''' InitializeProperties and is tested by GenerateResourceFormat, Enumeration and
        ''' FindStateTextEnumerationId. It equals the largest value the 16-bit unsigned EnumID
        ''' property holds.
        ''' </summary>
        Public Const InvalidEnumID As Integer = 65535

#End Region

#Region "Private Members"
        ''' <summary>
        ''' Set while this class itself writes alarm limits and state names, so that
        ''' OnResourcePropertyChanged ignores those writes; always reset in a Finally block. It is
        ''' not serialized, so it starts False after loading.
        ''' </summary>
        <NonSerialized()> Private m_ManualChange As Boolean

        ''' <summary>
        ''' Cache for the input's profile description, filled by ConfigureProperties through the
        ''' InputResourceInfo setter. It is not serialized, so after loading it is Nothing until the
        ''' getter reloads it from the module profile.
        ''' </summary>
        <NonSerialized()> Private m_InputResourceInfo As EnOceanDeviceInputInfo

        ''' <summary>
        ''' Bindings list handed out through IStateTextEnumerationProvider; created on first access
        ''' and appended to by ConfigureProperties.
        ''' </summary>
        <NonSerialized()> Private m_StateTextEnumerationBindings As List(Of StateTextEnumerationBindingInfo)

        ''' <summary>
        ''' Properties written only for profile 2.0 inputs; AdjustPropertyBinaryStream switches the
        ''' whole group into or out of the binary stream.
        ''' </summary>
        <NonSerialized()> Private m_EEP20PropertyGroup As List(Of ResourceProperty)

        ''' <summary>
        ''' Properties shared by every profile 2.x input; streamed whenever the profile is 2.x.
        ''' </summary>
        <NonSerialized()> Private m_EEP2XPropertyGroup As List(Of ResourceProperty)

        ''' <summary>
        ''' 2.x properties streamed only when EEP2X_ConversionType is 0.
        ''' </summary>
        <NonSerialized()> Private m_EEP2XLinearPropertyGroup As List(Of ResourceProperty)

        ''' <summary>
        ''' 2.x properties streamed only when EEP2X_ConversionType is 1.
        ''' </summary>
        <NonSerialized()> Private m_EEP2XDigitalPropertyGroup As List(Of ResourceProperty)

        ''' <summary>
        ''' 2.x properties streamed only when EEP2X_ConversionType is 2.
        ''' </summary>
        <NonSerialized()> Private m_EEP2XMultiStatePropertyGroup As List(Of ResourceProperty)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Like the other property accessors, this looks the property up by name in Properties and
        ''' casts it, so the name must match the one registered in InitializeProperties.
        ''' </summary>
        Public ReadOnly Property ModuleId As ScalarProperty
            Get
                Return CType(Properties("ModuleId"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' ORG byte derived from the module EEP in ConfigureProperties; ProfileVersion, and through
        ''' it every profile-dependent choice, is computed from this value.
        ''' </summary>
        Public ReadOnly Property Org As ScalarProperty
            Get
                Return CType(Properties("Org"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Used by profile 2.0 inputs. For one specific module EEP and the input name Illumination,
        ''' its value selects between two lookup-table ranges in WriteDataPropertyToStream.
        ''' </summary>
        Public ReadOnly Property DataByteIndex As ScalarProperty
            Get
                Return CType(Properties("DataByteIndex"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Profile 2.0 conversion: 2 gives a multi-state object, 0 an analog object and other
        ''' values a binary object, unless the rocker-switch rule in GetObjectType applies.
        ''' </summary>
        Public ReadOnly Property [ConversionType] As ScalarProperty
            Get
                Return CType(Properties("ConversionType"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property Mask As ScalarProperty
            Get
                Return CType(Properties("Mask"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Four bit fields, renamed in InitializeProperties. For profile 2.0, field 2 is the toggle
        ''' option read by ToogleModeOption, and CopyTo sets field 3 to the target's index.
        ''' </summary>
        Public ReadOnly Property [Options] As ExtendedBitFieldProperty
            Get
                Return CType(Properties("Options"), ExtendedBitFieldProperty)
            End Get
        End Property

        ''' <summary>
        ''' Overwritten from the parent module's MaxReceiveTime each time it is written to the
        ''' stream, provided a module is linked.
        ''' </summary>
        Public ReadOnly Property MaxReceiveTime As ScalarWithUnitsProperty
            Get
                Return CType(Properties("MaxReceiveTime"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property LookupTable As LookupTableProperty
            Get
                Return CType(Properties("LookupTable"), LookupTableProperty)
            End Get
        End Property

        Public ReadOnly Property Offset As ScalarWithUnitsProperty
            Get
                Return CType(Properties("Offset"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <summary>
        ''' Handed to the state-text enumeration machinery as the default value property.
        ''' </summary>
        Public ReadOnly Property [Default] As ScalarProperty
            Get
                Return CType(Properties("Default"), ScalarProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return CType(Properties("ObjectName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property ObjectUnit As ScalarProperty
            Get
                Return CType(Properties("ObjectUnit"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property CovPeriod As ScalarWithUnitsProperty
            Get
                Return CType(Properties("CovPeriod"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As ScalarWithUnitsProperty
            Get
                Return CType(Properties("CovMinSendTime"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovIncrement As ScalarWithUnitsProperty
            Get
                Return CType(Properties("CovIncrement"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return CType(Properties("ObjectType"), ScalarProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return CType(Properties("Visible"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' Key of the bound state-text enumeration, or InvalidEnumID when none is bound.
        ''' </summary>
        Public ReadOnly Property EnumID As ScalarProperty
            Get
                Return CType(Properties("EnumID"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' The getter loads lazily: while the cache is Nothing, each read calls
        ''' ReadInputConfigurationFromFile, which runs ConfigureProperties and assigns this property
        ''' when a matching input is found. If no input matches, the result stays Nothing and the
        ''' next read tries again. The setter raises a change notification.
        ''' </summary>
        Public Property InputResourceInfo As EnOceanDeviceInputInfo
            Get
                If m_InputResourceInfo Is Nothing Then
                    ReadInputConfigurationFromFile()
                End If
                Return m_InputResourceInfo
            End Get
            Set(ByVal value As EnOceanDeviceInputInfo)
                m_InputResourceInfo = value
                OnPropertyChanged(New PropertyChangedEventArgs(Me, "InputResourceInfo"))
            End Set
        End Property

        Public ReadOnly Property CustomInputName As StringProperty
            Get
                Return CType(Properties("CustomInputName"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' True only until ConfigureProperties first runs, and it gates the one-time defaults for a
        ''' freshly created input. It is neither streamed nor serialized.
        ''' </summary>
        Public ReadOnly Property IsNewWirelessInput As BooleanProperty
            Get
                Return CType(Properties("IsNewWirelessInput"), BooleanProperty)
            End Get
        End Property

        Public ReadOnly Property AlarmParameters As BacnetAlarmParametersProperty Implements IBacnetAlarmParametersProvider.AlarmParameters
            Get
                Return CType(Properties("AlarmParameters"), BacnetAlarmParametersProperty)
            End Get
        End Property

        Public ReadOnly Property FaultValueNames As StringProperty
            Get
                Return CType(Properties("FaultValueNames"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property AlarmValueNames As StringProperty
            Get
                Return CType(Properties("AlarmValueNames"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' Kept out of the binary stream. When it is False, the alarm parameters are written as a
        ''' patched copy; see WriteDataPropertyToStream.
        ''' </summary>
        Public ReadOnly Property AlarmEnable As BooleanProperty Implements IBacnetAlarmParametersProvider.AlarmEnable
            Get
                Return CType(Properties("AlarmEnable"), BooleanProperty)
            End Get
        End Property

        Private ReadOnly Property IBacnetAlarmParametersProvider_AlarmEnableValue As Boolean Implements IBacnetAlarmParametersProvider.AlarmEnableValue
            Get
                Return AlarmEnable.Value
            End Get
        End Property

        ''' <summary>
        ''' Profile 2.x conversion: 0 linear, 1 digital, 2 multi-state. It selects the 2.x sub-group
        ''' and, together with the rocker-switch test, the object type; any other value makes
        ''' AdjustPropertyBinaryStream throw.
        ''' </summary>
        Public ReadOnly Property EEP2X_ConversionType As ScalarProperty
            Get
                Return CType(Properties("EEP2X_ConversionType"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' For two specific module EEP values and the input name Illumination, a value of 16 here
        ''' selects the larger of two linear lookup ranges when the property is streamed.
        ''' </summary>
        Public ReadOnly Property EEP2X_BitOffset As ScalarProperty
            Get
                Return CType(Properties("EEP2X_BitOffset"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_BitSize As ScalarProperty
            Get
                Return CType(Properties("EEP2X_BitSize"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_MaxReceiveTime As ScalarWithUnitsProperty
            Get
                Return CType(Properties("EEP2X_MaxReceiveTime"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <summary>
        ''' 2.x counterpart of Options; its bit field 1 is named UseRaw instead of MRLinear.
        ''' </summary>
        Public ReadOnly Property EEP2X_Options As ExtendedBitFieldProperty
            Get
                Return CType(Properties("EEP2X_Options"), ExtendedBitFieldProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_LinearLookupTable As LookupTableProperty
            Get
                Return CType(Properties("EEP2X_LinearLookupTable"), LookupTableProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_LinearOffset As ScalarProperty
            Get
                Return CType(Properties("EEP2X_LinearOffset"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_LinearRescaleBitOffset As ScalarProperty
            Get
                Return CType(Properties("EEP2X_LinearRescaleBitOffset"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_LinearRescaleBitSize As ScalarProperty
            Get
                Return CType(Properties("EEP2X_LinearRescaleBitSize"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_LinearRescaleValues As ArrayProperty(Of ScalarProperty)
            Get
                Return CType(Properties("EEP2X_LinearRescaleValues"), ArrayProperty(Of ScalarProperty))
            End Get
        End Property

        ''' <summary>
        ''' The padding properties are filled with byte 255. InitializeProperties creates the
        ''' digital one with length 43 and the linear and multi-state ones with length 0.
        ''' </summary>
        Public ReadOnly Property EEP2X_LinearPadding As BinaryProperty
            Get
                Return CType(Properties("EEP2X_LinearPadding"), BinaryProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_DigitalMask As ScalarProperty
            Get
                Return CType(Properties("EEP2X_DigitalMask"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_DigitalLookupTable As LookupTableWithUnitsProperty
            Get
                Return CType(Properties("EEP2X_DigitalLookupTable"), LookupTableWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_DigitalPadding As BinaryProperty
            Get
                Return CType(Properties("EEP2X_DigitalPadding"), BinaryProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_MultiStateOffset As ScalarProperty
            Get
                Return CType(Properties("EEP2X_MultiStateOffset"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_MultiStateMask As ScalarProperty
            Get
                Return CType(Properties("EEP2X_MultiStateMask"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_MultiStateLookupTable As LookupTableWithUnitsProperty
            Get
                Return CType(Properties("EEP2X_MultiStateLookupTable"), LookupTableWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property EEP2X_MultiStatePadding As BinaryProperty
            Get
                Return CType(Properties("EEP2X_MultiStatePadding"), BinaryProperty)
            End Get
        End Property

        ''' <summary>
        ''' The group fields are not serialized, so each of these getters creates an empty list
        ''' whenever its field is Nothing; InitializeProperties fills the lists.
        ''' </summary>
        Private ReadOnly Property EEP20PropertyGroup As List(Of ResourceProperty)
            Get
                If m_EEP20PropertyGroup Is Nothing Then
                    m_EEP20PropertyGroup = New List(Of ResourceProperty)
                End If
                Return m_EEP20PropertyGroup
            End Get
        End Property

        Private ReadOnly Property EEP2XPropertyGroup As List(Of ResourceProperty)
            Get
                If m_EEP2XPropertyGroup Is Nothing Then
                    m_EEP2XPropertyGroup = New List(Of ResourceProperty)
                End If
                Return m_EEP2XPropertyGroup
            End Get
        End Property

        Private ReadOnly Property EEP2XLinearPropertyGroup As List(Of ResourceProperty)
            Get
                If m_EEP2XLinearPropertyGroup Is Nothing Then
                    m_EEP2XLinearPropertyGroup = New List(Of ResourceProperty)
                End If
                Return m_EEP2XLinearPropertyGroup
            End Get
        End Property

        Private ReadOnly Property EEP2XDigitalPropertyGroup As List(Of ResourceProperty)
            Get
                If m_EEP2XDigitalPropertyGroup Is Nothing Then
                    m_EEP2XDigitalPropertyGroup = New List(Of ResourceProperty)
                End If
                Return m_EEP2XDigitalPropertyGroup
            End Get
        End Property

        Private ReadOnly Property EEP2XMultiStatePropertyGroup As List(Of ResourceProperty)
            Get
                If m_EEP2XMultiStatePropertyGroup Is Nothing Then
                    m_EEP2XMultiStatePropertyGroup = New List(Of ResourceProperty)
                End If
                Return m_EEP2XMultiStatePropertyGroup
            End Get
        End Property

        ''' <summary>
        ''' Any assignment stores True, so this resource cannot be deactivated through this
        ''' property; the getter reports the base value.
        ''' </summary>
        Public Overrides Property Active As Boolean
            Get
                Return MyBase.Active
            End Get
            Set(ByVal value As Boolean)
                MyBase.Active = True
            End Set
        End Property

#End Region


#Region "Public Methods"

        ''' <summary>
        ''' Creates a new input at the given index; the index feeds the default object name and the
        ''' BACnet instance number.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor; it only forwards to the base.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Registers every property, then sets defaults, groups the profile-specific properties and
        ''' decides which groups are streamed. The groups can be filled only after all properties
        ''' exist. AdjustPropertyBinaryStream has to run after the groups are filled, or it would
        ''' toggle empty lists.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Properties.Add(New ScalarProperty(Me, "ModuleId", ScalarPropertyType.UnsignedInteger32Bits))

            Properties.Add(New ScalarProperty(Me, "Org", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "DataByteIndex", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "ConversionType", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "Mask", ScalarPropertyType.UnsignedInteger8Bits))
            ' Four bit fields, renamed further below; EEP2X_Options uses the same layout.
            Properties.Add(New ExtendedBitFieldProperty(Me, "Options", {1, 1, 2, 4}))

            Properties.Add(New ScalarWithUnitsProperty(Me, "MaxReceiveTime", ScalarPropertyType.UnsignedInteger16Bits))
            Properties.Add(New LookupTableWithUnitsProperty(Me, "LookupTable", 10, ScalarPropertyType.UnsignedInteger8Bits, ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Offset", ScalarPropertyType.Real32Bits))

            Properties.Add(New ScalarProperty(Me, "EEP2X_BitOffset", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_BitSize", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_ConversionType", ScalarPropertyType.UnsignedInteger8Bits))

            Properties.Add(New ScalarWithUnitsProperty(Me, "EEP2X_MaxReceiveTime", ScalarPropertyType.UnsignedInteger16Bits))
            Properties.Add(New ExtendedBitFieldProperty(Me, "EEP2X_Options", {1, 1, 2, 4}))

            Properties.Add(New LookupTableWithUnitsProperty(Me, "EEP2X_LinearLookupTable", 4, ScalarPropertyType.UnsignedInteger32Bits, ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_LinearOffset", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_LinearRescaleBitOffset", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_LinearRescaleBitSize", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ArrayProperty(Of ScalarProperty)(Me, "EEP2X_LinearRescaleValues", 4, ScalarPropertyType.Real32Bits))
            Properties.Add(New BinaryProperty(Me, "EEP2X_LinearPadding", 0))

            Properties.Add(New ScalarProperty(Me, "EEP2X_DigitalMask", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New LookupTableWithUnitsProperty(Me, "EEP2X_DigitalLookupTable", 5, ScalarPropertyType.UnsignedInteger8Bits, ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New BinaryProperty(Me, "EEP2X_DigitalPadding", 43))

            Properties.Add(New ScalarProperty(Me, "EEP2X_MultiStateOffset", ScalarPropertyType.SignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_MultiStateMask", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New LookupTableWithUnitsProperty(Me, "EEP2X_MultiStateLookupTable", 26, ScalarPropertyType.UnsignedInteger8Bits, ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New BinaryProperty(Me, "EEP2X_MultiStatePadding", 0))

            Properties.Add(New ScalarProperty(Me, "Default", ScalarPropertyType.Real32Bits))
            Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))

            Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "EnumID", ScalarPropertyType.UnsignedInteger16Bits))

            Properties.Add(New BacnetAlarmParametersProperty(Me, "AlarmParameters"))
            Properties.Add(New BooleanProperty(Me, "Visible"))

            Properties.Add(New StringProperty(Me, "CustomInputName"))
            Properties.Add(New BooleanProperty(Me, "IsNewWirelessInput"))

            Properties.Add(New StringProperty(Me, "FaultValueNames"))
            Properties.Add(New StringProperty(Me, "AlarmValueNames"))
            Properties.Add(New BooleanProperty(Me, "AlarmEnable"))

            Options.Bits(0).ChangeName("Reverse")
            Options.Bits(1).ChangeName("MRLinear")
            Options.Bits(2).ChangeName("ToggleType")
            Options.Bits(3).ChangeName("SmartVueLearnIndex")

            EEP2X_Options.Bits(0).ChangeName("Reverse")
            EEP2X_Options.Bits(1).ChangeName("UseRaw")
            EEP2X_Options.Bits(2).ChangeName("ToggleType")
            EEP2X_Options.Bits(3).ChangeName("SmartVueLearnIndex")

            ' The default name is the type's display name plus a one-based number, so the input at
            ' index 0 gets "<display name> 1".
            ObjectName.Value = String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType), Me.Index + 1)

            ObjectUnit.Value = EngineeringUnits.NoUnits

            ' All three masks default to 255, that is, all eight bits set.
            Mask.Value = 255
            EEP2X_DigitalMask.Value = 255
            EEP2X_MultiStateMask.Value = 255

            ' Visible is never streamed; it defaults to True for any non-negative index.
            Visible.IncludeInBinaryStream = False
            Visible.Value = Me.Index >= 0

            ' COV defaults: a minimum send time of 5 and a period of 300 (5 * 60), both in the
            ' seconds unit given when the properties were created.
            CovMinSendTime.Value = CType(5, Integer)
            CovPeriod.Value = CType(5 * 60, Integer)

            CovIncrement.Value = 1
            ' The increment's units are frozen; its base unit later follows ObjectUnit through
            ' UpdateCovIncrementUnit.
            CovIncrement.FreezeUnits = True

            EnumID.Value = InvalidEnumID
            ' Copies the resource's IsNew state; ConfigureProperties reads this flag and then
            ' clears it.
            IsNewWirelessInput.Value = Me.IsNew

            CustomInputName.IncludeInBinaryStream = False

            IsNewWirelessInput.IncludeInBinaryStream = False
            IsNewWirelessInput.CanBeSerialized = False

            AlarmEnable.IncludeInBinaryStream = False
            ' Ties the alarm parameters to the same "Alarms" requirement that
            ' ValidateConfiguration checks on the platform.
            AlarmParameters.Requirements.Add("Alarms")

            ' Placeholder text, shown until a limit change on a multi-state input fills in real
            ' state names; never streamed.
            AlarmValueNames.Value = "No values"
            AlarmValueNames.IncludeInBinaryStream = False

            FaultValueNames.Value = "No values"
            FaultValueNames.IncludeInBinaryStream = False

            EEP2X_LinearPadding.PaddingByte = 255

            EEP2X_DigitalPadding.PaddingByte = 255

            EEP2X_MultiStatePadding.PaddingByte = 255

            ' Group membership must match the branches in AdjustPropertyBinaryStream. A property
            ' placed in no group keeps its own streaming flag whatever the profile.
            EEP20PropertyGroup.Add(DataByteIndex)
            EEP20PropertyGroup.Add(Me.ConversionType)
            EEP20PropertyGroup.Add(Mask)
            EEP20PropertyGroup.Add(Options)
            EEP20PropertyGroup.Add(MaxReceiveTime)
            EEP20PropertyGroup.Add(LookupTable)
            EEP20PropertyGroup.Add(Offset)

            EEP2XPropertyGroup.Add(EEP2X_BitOffset)
            EEP2XPropertyGroup.Add(EEP2X_BitSize)
            EEP2XPropertyGroup.Add(EEP2X_ConversionType)
            EEP2XPropertyGroup.Add(EEP2X_MaxReceiveTime)
            EEP2XPropertyGroup.Add(EEP2X_Options)

            EEP2XLinearPropertyGroup.Add(EEP2X_LinearLookupTable)
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearOffset)
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearRescaleBitOffset)
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearRescaleBitSize)
            EEP2XLinearPropertyGroup.Add((EEP2X_LinearRescaleValues))
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearPadding)

            EEP2XDigitalPropertyGroup.Add((EEP2X_DigitalMask))
            EEP2XDigitalPropertyGroup.Add((EEP2X_DigitalLookupTable))
            EEP2XDigitalPropertyGroup.Add((EEP2X_DigitalPadding))

            EEP2XMultiStatePropertyGroup.Add(EEP2X_MultiStateOffset)
            EEP2XMultiStatePropertyGroup.Add(EEP2X_MultiStateMask)
            EEP2XMultiStatePropertyGroup.Add(EEP2X_MultiStateLookupTable)
            EEP2XMultiStatePropertyGroup.Add(EEP2X_MultiStatePadding)

            ' Org is still 0 at this point, so the profile counts as 2.0 and only the 2.0 group is
            ' streamed until Org is set.
            AdjustPropertyBinaryStream()

            Me.Save()
        End Sub

        ''' <summary>
        ''' Applies an input's profile description. It derives Org from the EEP, caches the
        ''' description, lets the helper set the resource properties, and for a new input applies
        ''' one-time defaults and enumeration bindings. It finishes by converting to the project's
        ''' measurement system and clearing IsNewWirelessInput, so later calls, such as those from
        ''' ReadInputConfigurationFromFile, skip the one-time part.
        ''' </summary>
        Public Sub ConfigureProperties(eepValue As Integer, wirelessInputInfo As EnOceanDeviceInputInfo)
            ' Org must be set before anything that reads ProfileVersion, such as
            ' IsMultiRangeConversionType below.
            Me.Org.Value = GetORGFromEEP(eepValue)
            Me.InputResourceInfo = wirelessInputInfo

            BacnetWirelessModuleProfileHelper.ConfigureResourceProperties(Me, wirelessInputInfo.DeviceProperties, IsNewWirelessInput.Value)

            If IsNewWirelessInput.Value Then
                ' A new multi-state input gets both limits zeroed and typed as 32-bit unsigned,
                ' and both name lists reset; m_ManualChange keeps OnResourcePropertyChanged from
                ' recomputing the names from these writes.
                If IsMultiRangeConversionType Then
                    m_ManualChange = True
                    Try
                        AlarmParameters.LowLimit.Value = 0
                        AlarmParameters.HighLimit.Value = 0

                        AlarmParameters.LowLimit.Type = ScalarPropertyType.UnsignedInteger32Bits
                        AlarmParameters.HighLimit.Type = ScalarPropertyType.UnsignedInteger32Bits

                        FaultValueNames.Value = "No values"
                        AlarmValueNames.Value = "No values"
                    Finally
                        m_ManualChange = False
                    End Try
                End If

                ' Only inputs named FanSpeed or Button get a predefined enumeration bound to
                ' EnumID. The FanSpeed name is compared untrimmed and Button after trimming, both
                ' ignoring case. FindStateTextEnumerationId is passed so that an EnumID already
                ' set on another input of the same name can be reused.
                If (String.Equals(InputResourceInfo.Name, "FanSpeed", StringComparison.InvariantCultureIgnoreCase)) Then
                    Dim enumeration = EnOceanDeviceProfileManager.GetDeviceEnumeration("FanSpeed")
                    CType(Me, IStateTextEnumerationProvider).StateTextEnumerationBindings.Add(New StateTextEnumerationBindingInfo(enumeration, EnumID, AddressOf FindStateTextEnumerationId))

                    Dim binder = New StateTextEnumerationBinder(Me)
                    binder.Bind()
                ElseIf (String.Equals(InputResourceInfo.Name.Trim, "Button", StringComparison.InvariantCultureIgnoreCase)) Then
                    Dim enumeration = EnOceanDeviceProfileManager.GetDeviceEnumeration("RockerSwitchMomentary")
                    CType(Me, IStateTextEnumerationProvider).StateTextEnumerationBindings.Add(New StateTextEnumerationBindingInfo(enumeration, EnumID, AddressOf FindStateTextEnumerationId))

                    Dim binder = New StateTextEnumerationBinder(Me)
                    binder.Bind()
                End If
            End If
            Me.ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
            IsNewWirelessInput.Value = False
        End Sub

        Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
            If MyBase.CanCopyTo(resource) = False Then
                Return False
            End If

            Return Me.IsConfigurationSupported(resource)
        End Function

        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            MyBase.CopyTo(resource)
            Dim wirelessInput = CType(resource, BacnetWirelessInputResource)
            wirelessInput.Options.Bits(3).Value = resource.Index
            wirelessInput.Options.Save()

            wirelessInput.EEP2X_Options.Bits(3).Value = resource.Index
            wirelessInput.EEP2X_Options.Save()
        End Sub

        ''' <summary>
        ''' Beyond the base checks, enum property values are validated against the profile when a
        ''' profile description is available; reading InputResourceInfo may load it here. On
        ''' platforms that support "Alarms" with alarms enabled, a notification class resource must
        ''' exist at index NotificationClassInstance - 1, so instance 3 is looked up at index 2. If
        ''' it is missing, InvalidConfigurationException is raised with the display index.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)
            If Not InputResourceInfo Is Nothing Then
                EnOceanValidationHelper.ValidateEnOceanEnumPropertyValues(InputResourceInfo, Me)
            End If
            If platform.SupportsRequirement("Alarms") AndAlso AlarmEnable.Value AndAlso ResourceManager.GetResourceInfo(GetType(BacnetNotificationClassResource), CType(AlarmParameters.NotificationClassInstance.Value - 1, Integer)) Is Nothing Then
                Throw New InvalidConfigurationException(String.Format("Unable to apply the configuration on wireless input #{0} due to the following error: The alarm parameters are referring an invalid notification class.", Me.GetIndexToDisplay))
            End If

        End Sub

        Private Function IsConfigurationSupported(ByVal resource As ConfigurableResource) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Refreshes derived values just before each property is serialized, then writes either the
        ''' property or a substitute. Select Case True runs only the first case whose condition
        ''' holds, and all of this is skipped when ResourceManager is Nothing.
        ''' </summary>
        Protected Overrides Sub WriteDataPropertyToStream(ByVal stream As System.IO.MemoryStream, ByVal prop As ResourceProperty)
            Dim propToDisplay As ResourceProperty = prop
            If ResourceManager IsNot Nothing Then
                Select Case True
                    ' The module stores its id as a hexadecimal string, which is parsed into the
                    ' 32-bit value, so "FF" becomes 255. Only the first relation in which this
                    ' resource is the target is used.
                    Case prop Is ModuleId
                        If ResourceManager.GetRelationsAsTarget(Me).Count > 0 Then
                            Dim moduleIdComplete As String = CType(ResourceManager.GetRelationsAsTarget(Me)(0).FromResource, BacnetWirelessModuleResource).ModuleId.Value
                            ModuleId.Value = Convert.ToUInt32(moduleIdComplete, 16)
                        End If
                    ' Both receive-time fields copy the module's value, so the stream carries the
                    ' module's setting whenever a module is linked.
                    Case prop Is MaxReceiveTime
                        If ResourceManager.GetRelationsAsTarget(Me).Count > 0 Then
                            MaxReceiveTime.Value = CType(ResourceManager.GetRelationsAsTarget(Me)(0).FromResource, BacnetWirelessModuleResource).MaxReceiveTime.Value
                        End If
                    Case prop Is EEP2X_MaxReceiveTime
                        If ResourceManager.GetRelationsAsTarget(Me).Count > 0 Then
                            EEP2X_MaxReceiveTime.Value = CType(ResourceManager.GetRelationsAsTarget(Me)(0).FromResource, BacnetWirelessModuleResource).MaxReceiveTime.Value
                        End If
                    Case prop Is EEP2X_BitOffset
                        ' For these two module EEP values and an input named exactly Illumination
                        ' (case-sensitive), the bit offset sets the Y values of the first two
                        ' linear lookup entries. With offset 16 they become 600/60000 or 0/1020;
                        ' with any other offset, 300/30000 or 0/510.
                        If ModuleEEP = 67237 AndAlso CustomInputName.Value = "Illumination" Then
                            If EEP2X_BitOffset.Value = 16 Then
                                EEP2X_LinearLookupTable.Value.Entries(0).YValue.Value = 600
                                EEP2X_LinearLookupTable.Value.Entries(1).YValue.Value = 60000
                            Else
                                EEP2X_LinearLookupTable.Value.Entries(0).YValue.Value = 300
                                EEP2X_LinearLookupTable.Value.Entries(1).YValue.Value = 30000
                            End If

                        End If
                        If ModuleEEP = 132773 AndAlso CustomInputName.Value = "Illumination" Then
                            If EEP2X_BitOffset.Value = 16 Then
                                EEP2X_LinearLookupTable.Value.Entries(0).YValue.Value = 0
                                EEP2X_LinearLookupTable.Value.Entries(1).YValue.Value = 1020
                            Else
                                EEP2X_LinearLookupTable.Value.Entries(0).YValue.Value = 0
                                EEP2X_LinearLookupTable.Value.Entries(1).YValue.Value = 510
                            End If
                        End If


                    ' The same scheme for profile 2.0 on a third EEP value: data byte index 1
                    ' selects 600/60000, and any other index selects 300/30000.
                    Case prop Is DataByteIndex
                        If ModuleEEP = 67079 AndAlso CustomInputName.Value = "Illumination" Then
                            If DataByteIndex.Value = 1 Then
                                LookupTable.Value.Entries(0).YValue.Value = 600
                                LookupTable.Value.Entries(1).YValue.Value = 60000
                            Else
                                LookupTable.Value.Entries(0).YValue.Value = 300
                                LookupTable.Value.Entries(1).YValue.Value = 30000

                            End If
                        End If


                    ' With alarms disabled, a copy of the alarm parameters is made through a
                    ' big-endian binary round trip, its notification class instance is set to 255,
                    ' and the copy is written instead. The stored parameters stay unchanged.
                    Case prop Is AlarmParameters
                        If AlarmEnable.Value = False Then
                            propToDisplay = New BacnetAlarmParametersProperty(Me, "AlarmParametersCopy")
                            propToDisplay.SetBinaryData(prop.GetBinaryData(Endianness.BigEndian), Endianness.BigEndian, True, False)

                            CType(propToDisplay, BacnetAlarmParametersProperty).NotificationClassInstance.Value = 255D
                        End If
                End Select
            End If

            ' propToDisplay is prop itself unless the alarm case above replaced it.
            MyBase.WriteDataPropertyToStream(stream, propToDisplay)
        End Sub

        ''' <summary>
        ''' Picks the BACnet object kind. A rocker-switch EEP whose toggle option equals 1 is
        ''' multi-state. Otherwise conversion type 2 gives multi-state, 0 gives analog and any other
        ''' value binary; a non-rocker 2.x input with EEP2X_ConversionType 1 is therefore binary.
        ''' </summary>
        Public Overloads Overrides Function GetObjectType() As BacnetObjectType
            If Common.EnOcean.IsRockerSwitch(ModuleEEP) AndAlso ToogleModeOption = 1 Then
                'it is a rocker switch
                Return BacnetObjectType.MultiState
            Else
                If Me.IsMultiRangeConversionType Then
                    Return BacnetObjectType.MultiState
                End If

                If Me.IsLinearConversionType Then
                    Return BacnetObjectType.Analog
                End If

                Return BacnetObjectType.Binary
            End If
        End Function

        ''' <summary>
        ''' The instance number is ObjectInstanceIdOffset + Index + 1 for every object type, so
        ''' index 0 always gets instance 1001; only the BACnet object type differs, with analog
        ''' input as the fallback.
        ''' </summary>
        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            Select Case GetObjectType()
                Case BacnetObjectType.Binary
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.BinaryInput, ObjectInstanceIdOffset + Index + 1)
                Case BacnetObjectType.MultiState
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput, ObjectInstanceIdOffset + Index + 1)
                Case Else
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.AnalogInput, ObjectInstanceIdOffset + Index + 1)
            End Select
        End Function

        Public Overrides Function HasPriorityTable() As Boolean
            Return False
        End Function

        Protected Overrides Sub OnSuccessfulConfigurationWrite(platform As Platforms.Platform)
        End Sub

        ''' <summary>
        ''' Rebuilds the display format after every save, since a save may have changed the
        ''' conversion type, EnumID or unit.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()

            GenerateResourceFormat()
        End Sub

        ''' <summary>
        ''' Boolean format for binary inputs that are not rocker switches, enumeration format when a
        ''' valid EnumID is set, engineering units otherwise; a rocker switch never takes the
        ''' boolean branch.
        ''' </summary>
        Private Sub GenerateResourceFormat()
            If GetObjectType() = BacnetObjectType.Binary AndAlso Not Common.EnOcean.IsRockerSwitch(ModuleEEP) Then
                ResourceFormat = CreateBooleanResourceFormat()
            ElseIf (Not EnumID Is Nothing) AndAlso EnumID.Value <> InvalidEnumID Then
                ResourceFormat = CreateEnumResourceFormat()
            Else
                ResourceFormat = CreateEngineeringUnitsFormat()
            End If
        End Sub

        ''' <summary>
        ''' Builds an off/on format only when the bound enumeration has exactly two members, using
        ''' numeric value 1 as the on text and 2 as the off text. Otherwise it returns Nothing, and
        ''' that becomes the resource format.
        ''' </summary>
        Private Function CreateBooleanResourceFormat() As BooleanFormat
            Dim format As BooleanFormat = Nothing
            If Not Enumeration Is Nothing Then
                If Enumeration.Members.Count = 2 Then
                    Dim [on] As String = Enumeration.GetTextValueFromNumericValue(1)
                    Dim off As String = Enumeration.GetTextValueFromNumericValue(2)
                    format = New BooleanFormat(off, [on])
                End If
            End If
            Return format
        End Function

        ''' <summary>
        ''' Combines the literal "ST" with the current EnumID.
        ''' </summary>
        Private Function CreateEnumResourceFormat() As EnumFormat
            Return New EnumFormat("ST", EnumID.Value)
        End Function

        ''' <summary>
        ''' The unit is resolved from ObjectUnit through UnitsManager.
        ''' </summary>
        Private Function CreateEngineeringUnitsFormat() As EngineeringUnitsFormat
            Return New EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
        End Function

        ''' <summary>
        ''' Re-reads the profile, which runs ConfigureProperties again when the input name matches,
        ''' and reselects the streamed property groups just before the base builds the data, so the
        ''' stream layout follows the current ORG and conversion type.
        ''' </summary>
        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            ReadInputConfigurationFromFile()
            AdjustPropertyBinaryStream()
            Return MyBase.GetConfigurationData()
        End Function

        ''' <summary>
        ''' Runs after each property is restored. A missing custom input name falls back to the
        ''' resource Name. Once ObjectType is restored, a multi-state input gets its alarm limits
        ''' retyped to 32-bit unsigned, matching what ConfigureProperties sets for new multi-state
        ''' inputs.
        ''' </summary>
        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
            MyBase.DeserializeProperty(prop, info)
            If prop Is CustomInputName AndAlso CustomInputName.Value Is Nothing Then

                CustomInputName.Value = Name
            ElseIf prop Is ObjectType Then
                Select Case GetObjectType()
                    Case BacnetObjectType.MultiState
                        AlarmParameters.LowLimit.Type = ScalarPropertyType.UnsignedInteger32Bits
                        AlarmParameters.HighLimit.Type = ScalarPropertyType.UnsignedInteger32Bits
                End Select
            End If
        End Sub

        ''' <summary>
        ''' The same format rebuild as after a save.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            GenerateResourceFormat()
        End Sub

        ''' <summary>
        ''' Finds the parent module, loads the device profile for its EEP and searches the profile's
        ''' inputs for the name matching CustomInputName, ignoring case. The first match goes to
        ''' ConfigureProperties and the search stops. Nothing happens when no module is linked or
        ''' the EEP is 0, and an unknown EEP raises DataException.
        ''' </summary>
        Private Sub ReadInputConfigurationFromFile()
            If Me.GetRelationsAsTarget().Count <> 0 Then
                Dim wirelessModule = CType(Me.GetRelationsAsTarget()(0).FromResource, BacnetWirelessModuleResource)
                Dim eepValue = CType(wirelessModule.ModuleType.Value, Integer)
                If eepValue <> 0 Then
                    Dim deviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(eepValue)
                    If deviceInfo Is Nothing Then
                        Throw New DataException(String.Format("Wireless Sensor Profile {0} cannot be found or is no longer supported.", EnOceanDeviceInfo.GetEquipmentProfile(eepValue)))
                    End If

                    Dim deviceInputs = deviceInfo.DeviceInputs
                    Dim inputName As String
                    For Each wirelessInputInfo In deviceInputs
                        Dim numRepeats As Integer = 1
                        ' Repeated inputs expand into numbered names, so with RepeatTime 3 an
                        ' input "X" yields "X 1", "X 2" and "X 3". A repeated input with
                        ' RepeatTime of 1 or less still gets the suffix and is matched as "X 1".
                        If wirelessInputInfo.IsRepeated AndAlso wirelessModule.RepeatTime.Value > 1 Then
                            numRepeats = CType(wirelessModule.RepeatTime.Value, Integer)
                        End If

                        For j = 1 To numRepeats

                            inputName = CType(IIf(wirelessInputInfo.IsRepeated, String.Format("{0} {1}", wirelessInputInfo.Name, j), wirelessInputInfo.Name), String)
                            If inputName.Equals(CustomInputName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                                ConfigureProperties(eepValue, wirelessInputInfo)
                                Return
                            End If
                        Next
                    Next

                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the module from the first relation in which this resource is the target, or
        ''' Nothing when no module is linked.
        ''' </summary>
        Public Function GetModuleResource() As BacnetWirelessModuleResource
            If GetRelationsAsTarget.Count > 0 Then
                Return CType(GetRelationsAsTarget()(0).FromResource, BacnetWirelessModuleResource)
            Else
                Return Nothing
            End If

        End Function


#Region "IEnumerationResource Members"

        ''' <summary>
        ''' The getter resolves the EnumID key through a temporary inactive state-text resource
        ''' created at index 0. Any exception during the lookup is caught and the result stays
        ''' Nothing, as it does for InvalidEnumID. The setter stores the key and ignores Nothing, so
        ''' EnumID cannot be cleared through it.
        ''' </summary>
        Public Property Enumeration As Enumeration Implements IEnumerationResource.Enumeration
            Get
                Dim enumProp As Enumeration = Nothing
                If (Not EnumID Is Nothing) AndAlso EnumID.Value <> InvalidEnumID Then

                    Try
                        Dim tempStateTextRes = CType(Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
                        enumProp = tempStateTextRes.GetEnumerationFromKey(EnumID.Value)
                    Catch ex As Exception
                    End Try

                End If

                Return enumProp
            End Get
            Set(ByVal value As Enumeration)
                If Not value Is Nothing Then
                    EnumID.Value = value.Key
                End If
            End Set
        End Property

        ''' <summary>
        ''' Repeats the Enumeration lookup on every read and is True whenever that lookup resolves.
        ''' </summary>
        Public ReadOnly Property IsEnumActive As Boolean Implements IEnumerationResource.IsEnumActive
            Get
                Return Not Enumeration Is Nothing
            End Get
        End Property

#End Region

#End Region

#Region "Priority Management"

        ''' <summary>
        ''' Reacts to edits made from outside. For a multi-state input, a new EnumID zeroes both
        ''' limits and resets both name lists, and a change to the low or high limit recomputes the
        ''' fault or alarm state names. A new ObjectUnit updates the COV increment unit. The flag is
        ''' held for the duration, so writes made here do not rerun this logic; nothing is done
        ''' while InUpdate is set, and the base handler always runs.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)

            If Not m_ManualChange AndAlso Not InUpdate Then

                m_ManualChange = True
                Try


                    Select Case True
                        Case e.Property Is EnumID
                            If Not GetObjectType() = BacnetObjectType.MultiState Then
                                Exit Select
                            End If

                            AlarmParameters.LowLimit.Value = 0
                            AlarmParameters.HighLimit.Value = 0
                            FaultValueNames.Value = "No values"
                            AlarmValueNames.Value = "No values"

                        ' The limit cases compare the root event's property, so they match changes
                        ' to the limits held inside AlarmParameters; the limit is converted to
                        ' UInt32 before the state names are formatted.
                        Case Not AlarmParameters Is Nothing AndAlso e.RootEvent.Property Is AlarmParameters.LowLimit
                            If Not GetObjectType() = BacnetObjectType.MultiState Then
                                Exit Select
                            End If
                            FaultValueNames.Value = BacnetFaultAndAlarmStatesHelper.FormatEnumStateNames(Enumeration, Convert.ToUInt32(AlarmParameters.LowLimit.Value))
                        Case Not AlarmParameters Is Nothing AndAlso e.RootEvent.Property Is AlarmParameters.HighLimit
                            If Not GetObjectType() = BacnetObjectType.MultiState Then
                                Exit Select
                            End If
                            AlarmValueNames.Value = BacnetFaultAndAlarmStatesHelper.FormatEnumStateNames(Enumeration, Convert.ToUInt32(AlarmParameters.HighLimit.Value))
                        Case e.Property Is ObjectUnit
                            UpdateCovIncrementUnit()
                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If
            MyBase.OnResourcePropertyChanged(e)
        End Sub
#End Region

#Region "Measurement system"

        ''' <summary>
        ''' After loading, the COV increment unit is recomputed from the restored ObjectUnit.
        ''' </summary>
        Protected Overrides Sub OnAfterDeserialization(info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)
            UpdateCovIncrementUnit()
        End Sub

        ''' <summary>
        ''' NoUnits clears the base unit, and any other unit is looked up through UnitsManager. The
        ''' notification that follows lets listeners pick up the new unit.
        ''' </summary>
        Private Sub UpdateCovIncrementUnit()
            If ObjectUnit.Value = EngineeringUnits.NoUnits Then
                CovIncrement.SetBaseUnits(Nothing)
            Else
                CovIncrement.SetBaseUnits(UnitsManager.GetUnit(ObjectUnit.Value))
            End If

            CovIncrement.NotifyValueChanged(CovIncrement, Nothing)
        End Sub
#End Region


#Region "IStateTextEnumerationProvider Members"
        ''' <summary>
        ''' Returns the EnumID of another resource of this type whose profile input has the same
        ''' name (ignoring case) and whose EnumID is set, so a second FanSpeed input reuses the
        ''' first one's EnumID; returns -1 when none qualifies. Resources without a profile
        ''' description are skipped, but the owner of prop needs one, since its name is read.
        ''' </summary>
        Public Function FindStateTextEnumerationId(ByVal prop As ResourceProperty) As Integer
            For Each wirelessInputRes As BacnetResource In ResourceManager.GetResources(Me.GetType, True)
                If Not wirelessInputRes Is Me Then
                    If wirelessInputRes.Properties.Contains(prop.Name) AndAlso wirelessInputRes.Properties.Item(prop.Name).Value <> BacnetWirelessInputResource.InvalidEnumID Then
                        Dim wirelessInputName As String = CType(prop.ResourceOwner, BacnetWirelessInputResource).InputResourceInfo.Name
                        Dim otherInputInfo As EnOceanDeviceInputInfo = CType(wirelessInputRes, BacnetWirelessInputResource).InputResourceInfo
                        If otherInputInfo IsNot Nothing AndAlso String.Equals(otherInputInfo.Name, wirelessInputName, StringComparison.InvariantCultureIgnoreCase) Then
                            Return CInt(wirelessInputRes.Properties.Item(prop.Name).Value)
                        End If
                    End If
                End If
            Next
            Return -1
        End Function

        Public ReadOnly Property EnumerationProperty() As ResourceProperty Implements IStateTextEnumerationProvider.EnumerationProperty
            Get
                Return EnumID
            End Get
        End Property

        Public ReadOnly Property DefaultValueProperty() As ResourceProperty Implements IStateTextEnumerationProvider.DefaultValueProperty
            Get
                Return [Default]
            End Get
        End Property

        Private ReadOnly Property IStateTextEnumerationProvider_ResourceManager() As ResourceManager Implements IStateTextEnumerationProvider.ResourceManager
            Get
                Return ResourceManager
            End Get
        End Property

        ''' <summary>
        ''' Created on first access; ConfigureProperties appends to it.
        ''' </summary>
        Private ReadOnly Property IStateTextEnumerationProvider_StateTextEnumerationBindings() As List(Of StateTextEnumerationBindingInfo) Implements IStateTextEnumerationProvider.StateTextEnumerationBindings
            Get
                If m_StateTextEnumerationBindings Is Nothing Then
                    m_StateTextEnumerationBindings = New List(Of StateTextEnumerationBindingInfo)
                End If
                Return m_StateTextEnumerationBindings
            End Get
        End Property


#End Region

        Private Sub IncludePropertyGroupInBinaryStream(propertyGroup As List(Of ResourceProperty))
            For Each prop In propertyGroup
                prop.IncludeInBinaryStream = True
            Next
        End Sub

        Private Sub ExcludePropertyGroupFromBinaryStream(propertyGroup As List(Of ResourceProperty))
            For Each prop In propertyGroup
                prop.IncludeInBinaryStream = False
            Next
        End Sub

        ''' <summary>
        ''' A group is streamed when the include list holds that same list instance; Contains
        ''' compares references here, because List does not override Equals. Each group passed in is
        ''' either fully included or fully excluded.
        ''' </summary>
        Private Sub IncludeExcludePropertyGroupsFromBinaryStream(propertyGroups() As List(Of ResourceProperty), propertyGoupsToInclude As List(Of List(Of ResourceProperty)))
            For Each propertyGroup In propertyGroups
                If propertyGoupsToInclude.Contains(propertyGroup) Then
                    IncludePropertyGroupInBinaryStream(propertyGroup)
                Else
                    ExcludePropertyGroupFromBinaryStream(propertyGroup)
                End If
            Next
        End Sub

        ''' <summary>
        ''' For profile 2.x, the common 2.x group and the sub-group for EEP2X_ConversionType (0
        ''' linear, 1 digital, 2 multi-state) are streamed and every other group is excluded; any
        ''' other conversion value throws. For profile 2.0 only the 2.0 group is streamed. With ORG
        ''' &amp;HD5 and conversion type 1, the 2.x and digital groups are streamed.
        ''' </summary>
        Private Sub AdjustPropertyBinaryStream()
            Dim propertyGroups() As List(Of ResourceProperty) = {EEP20PropertyGroup, EEP2XPropertyGroup, EEP2XLinearPropertyGroup, EEP2XDigitalPropertyGroup, EEP2XMultiStatePropertyGroup}
            Dim propertyGroupsToInclude As New List(Of List(Of ResourceProperty))

            If ProfileVersion = EnOceanProfileVersion.V2x Then
                propertyGroupsToInclude.Add(EEP2XPropertyGroup)
                Select Case (EEP2X_ConversionType.Value)
                    Case 0
                        propertyGroupsToInclude.Add(EEP2XLinearPropertyGroup)
                    Case 1
                        propertyGroupsToInclude.Add(EEP2XDigitalPropertyGroup)
                    Case 2
                        propertyGroupsToInclude.Add(EEP2XMultiStatePropertyGroup)
                    Case Else
                        Throw New Exception("Unhandled convertion type")
                End Select
            Else
                propertyGroupsToInclude.Add(EEP20PropertyGroup)
            End If
            IncludeExcludePropertyGroupsFromBinaryStream(propertyGroups, propertyGroupsToInclude)
        End Sub

        Public Shared Function GetProfileVersionFromORG(org As Integer) As EnOceanProfileVersion
            'Profile 2.X 
            '   FEATURE_LINEAR = 0xf6
            '   FEATURE_DIGITAL = 0xd5
            '   FEATURE_MULTI_STATE = 0xa5
            'Any other value represents profile 2.0

            Static eep2xOrg() As Integer = {&HF6, &HD5, &HA5}
            ' &HA5 gives V2x, while 0, the default Org, gives V20.
            If Array.IndexOf(eep2xOrg, org) <> -1 Then
                Return EnOceanProfileVersion.V2x
            Else
                Return EnOceanProfileVersion.V20
            End If
        End Function


        ''' <summary>
        ''' Derives the ORG byte from the EEP and classifies it.
        ''' </summary>
        Public Shared Function GetProfileVersionFromEEP(eep As Integer) As EnOceanProfileVersion
            Return GetProfileVersionFromORG(GetORGFromEEP(eep))
        End Function

        ''' <summary>
        ''' Takes the first byte of BinaryConverter.GetBytes(eep) as the ORG; which byte of the
        ''' integer that is depends on the byte order BinaryConverter uses.
        ''' </summary>
        Public Shared Function GetORGFromEEP(eep As Integer) As Integer
            Return BinaryConverter.GetBytes(eep)(0)
        End Function

        ''' <summary>
        ''' The linked module's ModuleType value, or 0 when no module is linked; 0 matches none of
        ''' the specific EEP checks in WriteDataPropertyToStream.
        ''' </summary>
        Public ReadOnly Property ModuleEEP() As Integer

            Get
                Dim moduleResource As BacnetWirelessModuleResource = GetModuleResource()
                If moduleResource IsNot Nothing Then
                    Return CType(moduleResource.ModuleType.Value, Integer)
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Computed from Org on every read, so changing Org immediately switches all
        ''' profile-dependent logic.
        ''' </summary>
        Public ReadOnly Property ProfileVersion() As EnOceanProfileVersion
            Get
                Return GetProfileVersionFromORG(CInt(Me.Org.Value))
            End Get
        End Property

        ''' <summary>
        ''' Bit field 2 of whichever option set the current profile uses; GetObjectType compares it
        ''' with 1.
        ''' </summary>
        Public ReadOnly Property ToogleModeOption As Double
            Get
                If Me.ProfileVersion = EnOceanProfileVersion.V2x Then
                    Return Me.EEP2X_Options.Bits(2).Value
                Else
                    Return Me.Options.Bits(2).Value
                End If
            End Get
        End Property

        ''' <summary>
        ''' True when the conversion field of the current profile holds 2.
        ''' </summary>
        Public ReadOnly Property IsMultiRangeConversionType() As Boolean
            Get
                Dim multiRange As Boolean = False
                If Me.ProfileVersion = EnOceanProfileVersion.V2x Then
                    If Me.EEP2X_ConversionType.Value = 2 Then
                        multiRange = True
                    End If
                Else
                    If Me.ConversionType.Value = 2 Then
                        multiRange = True
                    End If
                End If
                Return multiRange
            End Get
        End Property
        ''' <summary>
        ''' True when the conversion field of the current profile holds 0.
        ''' </summary>
        Public ReadOnly Property IsLinearConversionType() As Boolean
            Get
                Dim isLinear As Boolean = False

                If Me.ProfileVersion = EnOceanProfileVersion.V2x Then
                    If Me.EEP2X_ConversionType.Value = 0 Then
                        isLinear = True
                    End If
                Else
                    If Me.ConversionType.Value = 0 Then
                        isLinear = True
                    End If
                End If

                Return isLinear

            End Get
        End Property

        ''' <summary>
        ''' The object type, converted to the alarm type by its numeric value.
        ''' </summary>
        Private ReadOnly Property AlarmType() As BacnetAlarmType Implements IBacnetAlarmParametersProvider.AlarmType
            Get
                Return CType(GetObjectType(), BacnetAlarmType)
            End Get
        End Property

    End Class
End Namespace
