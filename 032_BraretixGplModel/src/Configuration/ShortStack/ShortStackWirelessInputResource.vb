' Models one input channel of an EnOcean wireless module on a ShortStack device, and turns that
' channel's settings into a binary configuration stream. The owning module resource is reached as
' the source of this resource's first incoming relation. The module's type selects a device
' profile, and the profile input whose name matches CustomInputName configures the properties. The
' Org byte then picks the EEP 2.0 or EEP 2.x layout, and AdjustPropertyBinaryStream marks only
' that layout's property groups for the stream. Present values are read through a shared common
' resource, which holds the network variable that carries several inputs.
Imports Braretix.Gpl.Extensibility.Validation
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.Validation
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Projects
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Diagnostics
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Tools
Imports System.Linq
Imports System.IO

Namespace Configuration.ShortStack


    ''' <summary>
    ''' Input resource for wireless input.
    ''' </summary>
    <Serializable(),
   Description("Wireless Input"),
   IncludeInStatistics(True),
   DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic),
   ResourceConfigurationInfo("WirelessSensor"),
   PointTypeId(&HA)>
    Public Class ShortStackWirelessInputResource
        Inherits ShortStackObjectResource
        Implements INetworkVariableModifiableValue
        Implements ISynchronizationManagerResource
        Implements IPresentValueHolder
        Implements ICommonResourceAssociation


        ''' <summary>
        ''' The two property layouts this resource can emit. ProfileVersion derives the active one
        ''' from Org, and AdjustPropertyBinaryStream acts on it.
        ''' </summary>
        Public Enum EnOceanProfileVersion
            V20
            V2x
        End Enum

        ''' <summary>
        ''' Stored as an unsigned 32-bit value. WriteDataPropertyToStream overwrites it with the
        ''' linked module's hexadecimal ModuleId just before it is written.
        ''' </summary>
        Public ReadOnly Property ModuleId() As ScalarProperty
            Get
                Return DirectCast(Properties("ModuleId"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Holds the first byte of the module's EEP, as set by ConfigureProperties.
        ''' GetProfileVersionFromORG maps it to the profile version that decides which property
        ''' groups are streamed.
        ''' </summary>
        Public ReadOnly Property Org() As ScalarProperty
            Get
                Return DirectCast(Properties("Org"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property DataByteIndex() As ScalarProperty
            Get
                Return DirectCast(Properties("DataByteIndex"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property ConversionType() As ScalarProperty
            Get
                Return DirectCast(Properties("ConversionType"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Defaults to &amp;HFF in InitializeProperties, so every bit passes until a profile
        ''' narrows it.
        ''' </summary>
        Public ReadOnly Property Mask() As ScalarProperty
            Get
                Return DirectCast(Properties("Mask"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Four named bit fields, Reverse, MRLinear, ToggleType and SmartVueLearnIndex, which are
        ''' renamed in InitializeProperties. CopyTo rewrites field 3 with the target's index.
        ''' </summary>
        Public ReadOnly Property Options() As ExtendedBitFieldProperty
            Get
                Return DirectCast(Properties("Options"), ExtendedBitFieldProperty)
            End Get
        End Property

        ''' <summary>
        ''' Part of the EEP 2.0 group. When the resource is linked, WriteDataPropertyToStream
        ''' replaces its value with the module's MaxReceiveTime.
        ''' </summary>
        Public ReadOnly Property MaxReceiveTime() As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("MaxReceiveTime"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <summary>
        ''' Declared here as a LookupTableProperty, but InitializeProperties stores a
        ''' LookupTableWithUnitsProperty with 10 entries under this name.
        ''' </summary>
        Public ReadOnly Property LookupTable() As LookupTableProperty
            Get
                Return DirectCast(Properties("LookupTable"), LookupTableProperty)
            End Get
        End Property

        Public ReadOnly Property Offset() As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("Offset"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property [Default]() As ScalarProperty
            Get
                Return DirectCast(Properties("Default"), ScalarProperty)
            End Get
        End Property


        ''' <summary>
        ''' Each access calls GetCommonResource again, so the value comes from the shared common
        ''' resource and never from this input.
        ''' </summary>
        Public ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                Return GetCommonResource.CovPeriod
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return GetCommonResource.CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' The programmatic name of the shared network variable. GetNetworkVariable uses the same
        ''' name to find it.
        ''' </summary>
        Public ReadOnly Property CommonOutputVariableName As String
            Get
                Return GetCommonResource.GetCommonVariableName
            End Get
        End Property

        ''' <summary>
        ''' Not serialized, so it is rebuilt on demand by the getter below after the resource is
        ''' loaded.
        ''' </summary>
        <NonSerialized()>
        Private m_InputResourceInfo As EnOceanDeviceInputInfo

        ''' <summary>
        ''' Gets or sets the standard input resource info associated with this instance
        ''' </summary>
        Public Property InputResourceInfo As EnOceanDeviceInputInfo
            Get
                ' Lazy load through ReadInputConfigurationFromFile, which sets this field via
                ' ConfigureProperties when a matching profile input is found. If nothing matches,
                ' the getter returns Nothing and tries the lookup again on the next access.
                If m_InputResourceInfo Is Nothing Then
                    ReadInputConfigurationFromFile()
                End If
                Return m_InputResourceInfo
            End Get
            Set(value As EnOceanDeviceInputInfo)
                ' Raises a plain property change, not a resource property change, so the name sync
                ' in OnResourcePropertyChanged does not react to it.
                m_InputResourceInfo = value
                OnPropertyChanged(New PropertyChangedEventArgs(Me, NameOf(InputResourceInfo)))
            End Set
        End Property

        Public ReadOnly Property InputName As StringProperty
            Get
                Return DirectCast(Properties("InputName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property CustomInputName As StringProperty
            Get
                Return DirectCast(Properties("CustomInputName"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' Set from IsNew during initialization, then passed to the profile helper in
        ''' ConfigureProperties and cleared afterwards. It is neither serialized nor streamed.
        ''' </summary>
        Public ReadOnly Property IsNewWirelessInput As BooleanProperty
            Get
                Return DirectCast(Properties("IsNewWirelessInput"), BooleanProperty)
            End Get
        End Property


        ''' <inheritdoc />
        Public Overloads ReadOnly Property ValueType As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
            Get
                ' Write and Read exchange doubles, so the modifiable value is reported as numeric.
                Return ModifiableValueType.Numeric
            End Get
        End Property

        '****  EEP 2.x properties ****
        Public ReadOnly Property EEP2X_ConversionType() As ScalarProperty
            Get
                ' Selects the EEP 2.x data sub-group in AdjustPropertyBinaryStream: 0 means
                ' linear, 1 digital and 2 multistate. Any other value makes that method throw.
                Return DirectCast(Properties("EEP2X_ConversionType"), ScalarProperty)
            End Get
        End Property
        ''' <summary>
        ''' When the module EEP matches one of the values checked in WriteDataPropertyToStream and
        ''' the input is "Illumination", a value of 16 here picks the larger pair of linear lookup Y
        ''' values.
        ''' </summary>
        Public ReadOnly Property EEP2X_BitOffset() As ScalarProperty
            Get
                Return DirectCast(Properties("EEP2X_BitOffset"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_BitSize() As ScalarProperty
            Get
                Return DirectCast(Properties("EEP2X_BitSize"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_MaxReceiveTime() As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("EEP2X_MaxReceiveTime"), ScalarWithUnitsProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_Options() As ExtendedBitFieldProperty
            Get
                Return DirectCast(Properties("EEP2X_Options"), ExtendedBitFieldProperty)
            End Get
        End Property
        '****  EEP 2.x properties - linear data ****
        Public ReadOnly Property EEP2X_LinearLookupTable() As LookupTableProperty
            Get
                Return DirectCast(Properties("EEP2X_LinearLookupTable"), LookupTableProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_LinearOffset() As ScalarProperty
            Get
                Return DirectCast(Properties("EEP2X_LinearOffset"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_LinearRescaleBitOffset() As ScalarProperty
            Get
                Return DirectCast(Properties("EEP2X_LinearRescaleBitOffset"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_LinearRescaleBitSize() As ScalarProperty
            Get
                Return DirectCast(Properties("EEP2X_LinearRescaleBitSize"), ScalarProperty)
            End Get
        End Property
        ''' <summary>
        ''' Four Real32 values, created in InitializeProperties. Part of the linear sub-group.
        ''' </summary>
        Public ReadOnly Property EEP2X_LinearRescaleValues() As ArrayProperty(Of ScalarProperty)
            Get
                Return DirectCast(Properties("EEP2X_LinearRescaleValues"), ArrayProperty(Of ScalarProperty))
            End Get
        End Property
        ''' <summary>
        ''' Filled with &amp;HFF bytes. It is streamed only when the linear sub-group is included.
        ''' </summary>
        Public ReadOnly Property EEP2X_LinearPadding() As BinaryProperty
            Get
                Return DirectCast(Properties("EEP2X_LinearPadding"), BinaryProperty)
            End Get
        End Property
        '****  EEP 2.x properties - digital data ****
        Public ReadOnly Property EEP2X_DigitalMask() As ScalarProperty
            Get
                Return DirectCast(Properties("EEP2X_DigitalMask"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_DigitalLookupTable() As LookupTableWithUnitsProperty
            Get
                Return DirectCast(Properties("EEP2X_DigitalLookupTable"), LookupTableWithUnitsProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_DigitalPadding() As BinaryProperty
            Get
                Return DirectCast(Properties("EEP2X_DigitalPadding"), BinaryProperty)
            End Get
        End Property
        '****  EEP 2.x properties - multistate data ****
        Public ReadOnly Property EEP2X_MultiStateOffset() As ScalarProperty
            Get
                Return DirectCast(Properties("EEP2X_MultiStateOffset"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_MultiStateMask() As ScalarProperty
            Get
                Return DirectCast(Properties("EEP2X_MultiStateMask"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_MultiStateLookupTable() As LookupTableWithUnitsProperty
            Get
                Return DirectCast(Properties("EEP2X_MultiStateLookupTable"), LookupTableWithUnitsProperty)
            End Get
        End Property
        Public ReadOnly Property EEP2X_MultiStatePadding() As BinaryProperty
            Get
                Return DirectCast(Properties("EEP2X_MultiStatePadding"), BinaryProperty)
            End Get
        End Property


        ''' <summary>
        ''' Set by SetupSynchronizationManagerResource. While true, InternalSetupResource skips
        ''' creating the association to the common resource.
        ''' </summary>
        <NonSerialized()>
        Private m_IsStub As Boolean

        ''' <summary>
        ''' Re-entrancy guard for the two-way sync between InputName and Name. Without it, each
        ''' handler's assignment would fire the other handler again.
        ''' </summary>
        <NonSerialized()>
        Private m_ModifyingName As Boolean

        ''' <summary>
        ''' The five group lists below are not serialized. Their getters create an empty list
        ''' whenever the field is Nothing, so callers never see Nothing.
        ''' </summary>
        <NonSerialized()>
        Private m_EEP20PropertyGroup As List(Of ResourceProperty)

        <NonSerialized()>
        Private m_EEP2XPropertyGroup As List(Of ResourceProperty)

        <NonSerialized()>
        Private m_EEP2XLinearPropertyGroup As List(Of ResourceProperty)

        <NonSerialized()>
        Private m_EEP2XDigitalPropertyGroup As List(Of ResourceProperty)

        <NonSerialized()>
        Private m_EEP2XMultiStatePropertyGroup As List(Of ResourceProperty)

        ''' <summary>
        ''' Lazily creates the list. InitializeProperties fills it with the EEP 2.0 data properties.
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
        ''' The getter passes through, but the setter ignores its argument.
        ''' </summary>
        Public Overrides Property Active As Boolean
            Get
                Return MyBase.Active
            End Get
            Set(value As Boolean)
                ' Any assignment, including False, leaves the resource active.
                MyBase.Active = True
            End Set
        End Property

        ''' <summary>
        ''' The owning module's ModuleType as an integer. WriteDataPropertyToStream compares it
        ''' against fixed profile values.
        ''' </summary>
        Private ReadOnly Property ModuleEEP As Integer
            Get
                Dim moduleResource = GetModuleResource()
                If moduleResource IsNot Nothing Then
                    Return CInt(moduleResource.ModuleType.Value)
                End If
                ' Nothing converts to 0 for an Integer, so an unlinked resource reports 0 and
                ' matches none of the compared values.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Recomputed from Org on every access, so changing Org immediately changes which groups
        ''' AdjustPropertyBinaryStream includes.
        ''' </summary>
        Public ReadOnly Property ProfileVersion As EnOceanProfileVersion
            Get
                Return GetProfileVersionFromORG(CInt(Me.Org.Value))
            End Get
        End Property


        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Registers every property, names the option bits, and sets the mask and padding defaults.
        ''' It then builds the five EEP property groups from the registered properties and applies
        ''' the stream selection before Save. The groups hold references to the same property
        ''' objects, so the properties must be added before the groups are filled.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            Properties.Add(New ScalarProperty(Me, "ModuleId", ScalarPropertyType.UnsignedInteger32Bits))
            Properties.Add(New ScalarProperty(Me, "Org", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "DataByteIndex", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "ConversionType", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "Mask", ScalarPropertyType.UnsignedInteger8Bits))
            ' The array gives the four option fields, which are renamed further down through
            ' Bits(0) to Bits(3).
            Properties.Add(New ExtendedBitFieldProperty(Me, "Options", {1, 1, 2, 4}))
            Properties.Add(New ScalarWithUnitsProperty(Me, "MaxReceiveTime", ScalarPropertyType.UnsignedInteger16Bits))
            ' Ten entries with unsigned 8-bit X values and Real32 Y values.
            ' WriteDataPropertyToStream may overwrite the Y values of entries 0 and 1.
            Properties.Add(New LookupTableWithUnitsProperty(Me, "LookupTable", 10, ScalarPropertyType.UnsignedInteger8Bits, ScalarPropertyType.Real32Bits))

            Properties.Add(New ScalarWithUnitsProperty(Me, "Offset", ScalarPropertyType.Real32Bits))


            Properties.Add(New ScalarProperty(Me, "EEP2X_BitOffset", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_BitSize", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_ConversionType", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "EEP2X_MaxReceiveTime", ScalarPropertyType.UnsignedInteger16Bits))
            Properties.Add(New ExtendedBitFieldProperty(Me, "EEP2X_Options", {1, 1, 2, 4}))
            ' Linear data properties
            Properties.Add(New LookupTableWithUnitsProperty(Me, "EEP2X_LinearLookupTable", 4, ScalarPropertyType.UnsignedInteger32Bits, ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_LinearOffset", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_LinearRescaleBitOffset", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_LinearRescaleBitSize", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ArrayProperty(Of ScalarProperty)(Me, "EEP2X_LinearRescaleValues", 4, New Object() {ScalarPropertyType.Real32Bits}))
            Properties.Add(New BinaryProperty(Me, "EEP2X_LinearPadding", 0))
            ' Digital data properties
            Properties.Add(New ScalarProperty(Me, "EEP2X_DigitalMask", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New LookupTableWithUnitsProperty(Me, "EEP2X_DigitalLookupTable", 5, ScalarPropertyType.UnsignedInteger8Bits, ScalarPropertyType.UnsignedInteger8Bits))
            ' The padding properties use &HFF as their fill byte, set below.
            Properties.Add(New BinaryProperty(Me, "EEP2X_DigitalPadding", 43))
            ' Multistate data properties
            Properties.Add(New ScalarProperty(Me, "EEP2X_MultiStateOffset", ScalarPropertyType.SignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "EEP2X_MultiStateMask", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New LookupTableWithUnitsProperty(Me, "EEP2X_MultiStateLookupTable", 26, ScalarPropertyType.UnsignedInteger8Bits, ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New BinaryProperty(Me, "EEP2X_MultiStatePadding", 0))

            Properties.Add(New ScalarProperty(Me, "Default", ScalarPropertyType.Real32Bits))

            Properties.Add(New StringProperty(Me, "InputName"))
            Properties.Add(New StringProperty(Me, "CustomInputName"))

            Properties.Add(New BooleanProperty(Me, "IsNewWirelessInput"))

            ' The EEP 2.x options use the same positions but name field 1 UseRaw instead of
            ' MRLinear.
            Options.Bits(0).ChangeName("Reverse")
            Options.Bits(1).ChangeName("MRLinear")
            Options.Bits(2).ChangeName("ToggleType")
            Options.Bits(3).ChangeName("SmartVueLearnIndex")

            EEP2X_Options.Bits(0).ChangeName("Reverse")
            EEP2X_Options.Bits(1).ChangeName("UseRaw")
            EEP2X_Options.Bits(2).ChangeName("ToggleType")
            EEP2X_Options.Bits(3).ChangeName("SmartVueLearnIndex")

            ' All three masks start at &HFF, so no bits are filtered until a profile sets narrower
            ' masks.
            Mask.Value = &HFF
            EEP2X_DigitalMask.Value = &HFF
            EEP2X_MultiStateMask.Value = &HFF


            ' Records whether the resource was created new. The value only matters for the first
            ' ConfigureProperties call, which clears it.
            IsNewWirelessInput.Value = Me.IsNew
            IsNewWirelessInput.CanBeSerialized = False

            EEP2X_LinearPadding.PaddingByte = CByte(&HFF)
            EEP2X_DigitalPadding.PaddingByte = CByte(&HFF)
            EEP2X_MultiStatePadding.PaddingByte = CByte(&HFF)

            ' These three properties are kept in the model but left out of the binary stream.
            ' AdjustPropertyBinaryStream never touches them, because they belong to no group.
            InputName.IncludeInBinaryStream = False
            CustomInputName.IncludeInBinaryStream = False
            IsNewWirelessInput.IncludeInBinaryStream = False

            'Adding EEP20 <data> accordingly to the SWI data model  9.1 EnOcean V2.0 <data> sub-node 
            EEP20PropertyGroup.Add(DataByteIndex)
            EEP20PropertyGroup.Add(ConversionType)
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

            'Adding EEP2x sub-node 9.3 EnOcean V2.x <data> - Linear sub-node 
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearLookupTable)
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearOffset)
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearRescaleBitOffset)
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearRescaleBitSize)
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearRescaleValues)
            EEP2XLinearPropertyGroup.Add(EEP2X_LinearPadding)
            'Adding EEP2x sub-node 9.3 EnOcean V2.x <data> - digital sub-node 
            EEP2XDigitalPropertyGroup.Add(EEP2X_DigitalMask)
            EEP2XDigitalPropertyGroup.Add(EEP2X_DigitalLookupTable)
            EEP2XDigitalPropertyGroup.Add(EEP2X_DigitalPadding)
            'Adding EEP2x sub-node 9.3 EnOcean V2.x <data> - Multistate
            EEP2XMultiStatePropertyGroup.Add(EEP2X_MultiStateOffset)
            EEP2XMultiStatePropertyGroup.Add(EEP2X_MultiStateMask)
            EEP2XMultiStatePropertyGroup.Add(EEP2X_MultiStateLookupTable)
            EEP2XMultiStatePropertyGroup.Add(EEP2X_MultiStatePadding)
            ' Picks the included groups from Org's current value, so the stream flags are
            ' consistent right after initialization.
            AdjustPropertyBinaryStream()

            ' Commits the defaults set above as the resource's saved state.
            Save()
        End Sub

        ''' <summary>
        ''' Links this input to its common resource as an association, so the resource manager can
        ''' resolve the relationship.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Stubs created for synchronization, and resources with a negative index, get no
            ' association.
            If Not m_IsStub AndAlso Index >= 0 Then
                ResourceManager.AddRelation(Me, GetCommonResource(), ResourceRelationshipType.Association)
            End If
        End Sub

        ''' <summary>
        ''' Applies one profile input to this resource. Org comes from the EEP, and the profile
        ''' helper then fills the data properties. For a freshly created input, the helper receives
        ''' IsNewWirelessInput as True.
        ''' </summary>
        Public Sub ConfigureProperties(eepValue As Integer, wirelessInputInfo As EnOceanDeviceInputInfo)

            ' Org must be set first, because the helper and AdjustPropertyBinaryStream both rely
            ' on ProfileVersion.
            Me.Org.Value = GetORGFromEEP(eepValue)

            Me.InputResourceInfo = wirelessInputInfo

            ' The flag tells the helper whether this is a new input. It is cleared below, so later
            ' reconfigurations, for example from GetConfigurationData, are not treated as new.
            ShortStackWirelessModuleProfileHelper.ConfigureResourceProperties(Me, wirelessInputInfo.DeviceProperties, Me.IsNewWirelessInput.Value)

            ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)

            ' Only the first configuration sees IsNewWirelessInput as True.
            Me.IsNewWirelessInput.Value = False
        End Sub


        ''' <summary>
        ''' A copy requires the base checks to pass and the target's configuration to be supported.
        ''' </summary>
        Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
            If Not MyBase.CanCopyTo(resource) Then
                Return False
            End If

            ' Verify if target resource profile is supported
            Return IsConfigurationSupported(resource)
        End Function


        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            MyBase.CopyTo(resource)
            ' The options and EEP 2.x options hold SmartVueLearnIndex in field 3, which stays tied
            ' to the device the input sits on. After the base copy, both are rewritten with the
            ' target's own Index and saved, so the source's value is not carried over.
            Dim target = DirectCast(resource, ShortStackWirelessInputResource)

            'The following properties are device specific and refer to the device on which they are assigned  
            target.Options.Bits(3).Value = resource.Index
            target.Options.Save()
            target.EEP2X_Options.Bits(3).Value = resource.Index
            target.EEP2X_Options.Save()
        End Sub


        ''' <summary>
        ''' Runs the enum-value checks only when profile information can be resolved. Unlinked
        ''' resources get the base validation alone.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Braretix.Gpl.Model.Platforms.Platform)
            MyBase.ValidateConfiguration(platform)
            If Me.InputResourceInfo IsNot Nothing Then
                EnOceanValidationHelper.ValidateEnOceanEnumPropertyValues(Me.InputResourceInfo, Me)
            End If
        End Sub


        ''' <summary>
        ''' Accepts every target, so CanCopyTo depends only on the base checks.
        ''' </summary>
        Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean
            Return True
        End Function


        ''' <summary>
        ''' Refreshes some values from the linked module just before each property is written, then
        ''' writes through the base class. Select Case True runs the first case whose reference
        ''' comparison matches the property being written.
        ''' </summary>
        Protected Overrides Sub WriteDataPropertyToStream(stream As MemoryStream, prop As ResourceProperty)
            If ResourceManager IsNot Nothing Then
                ' An unlinked resource, one with no incoming relation, skips every refresh and
                ' writes its stored values unchanged.
                If ResourceManager.GetRelationsAsTarget(Me).Count > 0 Then
                    Select Case True
                        Case (prop Is ModuleId)
                            ' The module stores its ID as a hexadecimal string. Convert.ToUInt32
                            ' with base 16 parses it, so "1A2B" becomes 6699. A string that is not
                            ' hexadecimal makes this conversion throw.
                            Dim moduleIdStr As String = CType(ResourceManager.GetRelationsAsTarget(Me)(0).FromResource, ShortStackWirelessModuleResource).ModuleId.Value
                            ModuleId.Value = Convert.ToUInt32(moduleIdStr, 16)
                        Case (prop Is MaxReceiveTime)
                            ' Both profile layouts take the receive timeout from the module, so
                            ' the module's setting wins over the value stored on this input.
                            MaxReceiveTime.Value = CType(ResourceManager.GetRelationsAsTarget(Me)(0).FromResource, ShortStackWirelessModuleResource).MaxReceiveTime.Value
                        Case (prop Is EEP2X_MaxReceiveTime)
                            If ResourceManager.GetRelationsAsTarget(Me).Count > 0 Then
                                EEP2X_MaxReceiveTime.Value = CType(ResourceManager.GetRelationsAsTarget(Me)(0).FromResource, ShortStackWirelessModuleResource).MaxReceiveTime.Value
                            End If
                        Case (prop Is EEP2X_BitOffset)
                            ' For specific module EEP values and an input named "Illumination",
                            ' the first two linear lookup Y values depend on EEP2X_BitOffset. With
                            ' the first module value, an offset of 16 gives 600 and 60000, and any
                            ' other offset gives 300 and 30000.
                            If ModuleEEP = 67237 Then
                                If CustomInputName.Value = "Illumination" Then
                                    If EEP2X_BitOffset.Value = 16 Then
                                        EEP2X_LinearLookupTable.Value.Entries(0).YValue.Value = 600
                                        EEP2X_LinearLookupTable.Value.Entries(1).YValue.Value = 60000
                                    Else
                                        EEP2X_LinearLookupTable.Value.Entries(0).YValue.Value = 300
                                        EEP2X_LinearLookupTable.Value.Entries(1).YValue.Value = 30000
                                    End If
                                End If
                            End If
                            If ModuleEEP = 132773 Then
                                If CustomInputName.Value = "Illumination" Then
                                    If EEP2X_BitOffset.Value = 16 Then
                                        EEP2X_LinearLookupTable.Value.Entries(0).YValue.Value = 0
                                        EEP2X_LinearLookupTable.Value.Entries(1).YValue.Value = 1020
                                    Else
                                        EEP2X_LinearLookupTable.Value.Entries(0).YValue.Value = 0
                                        EEP2X_LinearLookupTable.Value.Entries(1).YValue.Value = 510
                                    End If

                                End If
                            End If

                        Case (prop Is DataByteIndex)
                            ' The same adjustment for the EEP 2.0 layout is keyed on
                            ' DataByteIndex. A value of 1 gives Y values 600 and 60000, and any
                            ' other value gives 300 and 30000.
                            If ModuleEEP = 67079 Then
                                If CustomInputName.Value = "Illumination" Then
                                    If DataByteIndex.Value = 1 Then
                                        Me.LookupTable.Value.Entries(0).YValue.Value = 600
                                        Me.LookupTable.Value.Entries(1).YValue.Value = 60000
                                    Else
                                        Me.LookupTable.Value.Entries(0).YValue.Value = 300
                                        Me.LookupTable.Value.Entries(1).YValue.Value = 30000
                                    End If

                                End If
                            End If

                    End Select

                End If
            End If

            ' Always runs, whether or not a value was refreshed above.
            MyBase.WriteDataPropertyToStream(stream, prop)
        End Sub

        ''' <summary>
        ''' Copies changes to InputName into the resource Name. OnPropertyChanged below copies Name
        ''' back into InputName.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' The guard stops the Name assignment from re-entering through OnPropertyChanged and
            ' writing InputName again.
            If Not m_ModifyingName AndAlso e.Property Is InputName Then
                m_ModifyingName = True
                Me.Name = Me.InputName.Value
                m_ModifyingName = False
            End If
        End Sub


        ''' <summary>
        ''' The reverse direction of the sync: a Name change is copied into InputName and saved.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            ' The property name is compared case-insensitively against Name.
            If Not m_ModifyingName AndAlso String.Equals(e.PropertyName, NameOf(Me.Name), StringComparison.InvariantCultureIgnoreCase) Then
                m_ModifyingName = True
                Me.InputName.Value = Me.Name
                Me.InputName.Save()
                m_ModifyingName = False
            End If
        End Sub


        ''' <summary>
        ''' Overridden with an empty body, so the base class's handling after a successful
        ''' configuration write does not run for this resource.
        ''' </summary>
        Protected Overrides Sub OnSuccessfulConfigurationWrite(platform As Platform)
        End Sub

        ''' <inheritdoc/>
        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            ' Profile data is re-read and the stream groups are recomputed before the base class
            ' builds the configuration. This keeps Org, the conversion type and the streamed
            ' groups in step with the current module profile.
            ReadInputConfigurationFromFile()
            AdjustPropertyBinaryStream()

            Return MyBase.GetConfigurationData()
        End Function

        ''' <summary>
        ''' After a property is restored, an empty InputName or CustomInputName is filled in from
        ''' the resource Name.
        ''' </summary>
        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
            MyBase.DeserializeProperty(prop, info)

            ' CustomInputName is the key ReadInputConfigurationFromFile matches against profile
            ' input names, so it must not stay Nothing.
            If prop Is CustomInputName AndAlso CustomInputName.Value Is Nothing Then
                CustomInputName.Value = Name
                CustomInputName.Save()
            End If

            ' The guard stops the InputName assignment from setting Name through the sync handlers
            ' while deserialization is in progress.
            If prop Is InputName AndAlso InputName.Value Is Nothing Then
                m_ModifyingName = True
                Me.InputName.Value = Name
                Me.InputName.Save()
                m_ModifyingName = False
            End If
        End Sub

        ''' <summary>
        ''' Finds the profile input whose name equals CustomInputName and applies it with
        ''' ConfigureProperties. The first match ends the search.
        ''' </summary>
        Private Sub ReadInputConfigurationFromFile()
            ' No incoming relation means there is no module to read a profile from, so nothing is
            ' configured.
            If GetRelationsAsTarget.Count = 0 Then 'For groups
                Return
            End If
            Dim resource As ShortStackWirelessModuleResource = CType(GetRelationsAsTarget()(0).FromResource, ShortStackWirelessModuleResource)

            Dim moduleType = CInt(resource.ModuleType.Value)
            Dim devInfo = EnOceanDeviceProfileManager.GetDeviceInfo(moduleType)

            ' A ModuleType of 0 skips the profile lookup entirely.
            If resource.ModuleType.Value <> 0 Then
                If devInfo Is Nothing Then
                    ' A nonzero module type with no known profile is treated as a data error, not
                    ' ignored.
                    Throw New DataException($"Wireless Sensor Profile {EnOceanDeviceInfo.GetEquipmentProfile(moduleType)} cannot be found or is no longer supported.")
                End If

                Dim inputs = devInfo.DeviceInputs
                For Each input As EnOceanDeviceInputInfo In inputs
                    ' support for multiple inputs that may exist
                    Dim totalNoOfInputs As Integer = 1
                    ' A repeated input expands into RepeatTime numbered copies. Otherwise there is
                    ' a single copy.
                    If input.IsRepeated AndAlso resource.RepeatTime.Value > 1 Then
                        totalNoOfInputs = CInt(resource.RepeatTime.Value)
                    End If

                    For intIndex As Integer = 1 To totalNoOfInputs
                        ' Repeated inputs are matched with a numeric suffix. An input
                        ' "Temperature" with RepeatTime 3 yields "Temperature 1", "Temperature 2"
                        ' and "Temperature 3". A repeated input with RepeatTime of 1 or less still
                        ' yields "Temperature 1".
                        Dim inputToProcess As String = CStr(IIf(input.IsRepeated, $"{input.Name} {intIndex}", input.Name))

                        ' The comparison ignores case, so "temperature 2" matches "Temperature 2".
                        If inputToProcess.Equals(CustomInputName.Value, StringComparison.InvariantCultureIgnoreCase) Then

                            ' This call also sets InputResourceInfo, which completes the getter's
                            ' lazy load.
                            ConfigureProperties(moduleType, input)
                            Return
                        End If

                    Next
                Next
            End If
        End Sub


        Public Overrides Sub Delete()

            ' Deactivate the Network Status Variable resource
            Dim nviHelper As New ShortStackNetworkVariableStatusHelper
            ' The network variable status resource is deactivated before the base deletion removes
            ' this resource.
            nviHelper.DeactivateNetworkVariableStatusResource(Me)

            MyBase.Delete()
        End Sub

        ''' <summary>
        ''' The module is the source of the first incoming relation. Without any incoming relation,
        ''' this returns Nothing.
        ''' </summary>
        Public Function GetModuleResource() As ShortStackWirelessModuleResource
            Return If(Me.GetRelationsAsTarget.Count > 0, CType(Me.GetRelationsAsTarget()(0).FromResource, ShortStackWirelessModuleResource), Nothing)
        End Function

        ''' <summary>
        ''' Resolves the shared resource that holds the network variable for this input. It is
        ''' looked up again on every call, not cached.
        ''' </summary>
        Friend Function GetCommonResource() As INetworkVariableStatusResource
            Dim commonResource As INetworkVariableStatusResource
            ' First-generation device templates use one inactive common resource per block of
            ' seven inputs. Other templates delegate to the status helper.
            If CType(DevicePlatform, ShortStackPlatform).DeviceTemplate.Generation = 1 Then
                ' Integer division groups the inputs: indexes 0 to 6 map to common resource 0, and
                ' index 9 maps to 1.
                commonResource = DirectCast(ResourceManager.CreateInactiveResource(GetType(ShortStackWirelessInputCommonResource), (Me.Index \ 7)), INetworkVariableStatusResource)
            Else
                commonResource = (New ShortStackNetworkVariableStatusHelper()).GetNetworkVariableStatusResource(Me)
            End If
            Return commonResource

        End Function

        ''' <summary>
        ''' Resolves the name shown for the associated common resource.
        ''' </summary>
        Private Function GetCommonResourceName() As String Implements ICommonResourceAssociation.GetCommonResourceName
            Dim commonResource As INetworkVariableStatusResource = GetCommonResource()
            ' Status resources expose their network name. Other common resources fall back to the
            ' common variable name.
            If TypeOf commonResource Is ShortStackNetworkVariableStatusResource Then
                Return CType(commonResource, ShortStackNetworkVariableStatusResource).NetworkName.Value
            End If
            Return commonResource.GetCommonVariableName()
        End Function


        ''' <summary>
        ''' Looks up the network variable through the device's LON service and the "Program" object,
        ''' by the common resource's programmatic name.
        ''' </summary>
        Public Function GetNetworkVariable() As INetworkVariable
            Dim service = DevicePlatform.Device.GetService(Of ILonService)()
            ' The query passes False as its second argument, and the result is cast straight to
            ' INetworkVariable without a Nothing check.
            Dim nv = CType(CType(service.LonMarkObjects("Program"), ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & GetCommonResource.GetCommonVariableName(), False), INetworkVariable)
            ' Applies the common resource's format to the variable, using the service's program
            ' ID, so its fields decode before they are read.
            nv.ChangeFormat(New TypeFormatInfo(GetCommonResource.GetCommonVariableFormat(), Drf.FileScope.First, service.ProgramId))

            Return nv
        End Function


        ''' <summary>
        ''' Writing is delegated to the shared modify helper, with this resource and the device's
        ''' ShortStack platform.
        ''' </summary>
        Public Sub Write(value As Double, modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
            ShortStackObjectResourceModifyHelper.Write(CType(DevicePlatform, ShortStackPlatform), Me, value, modeIsManual)
        End Sub

        ''' <summary>
        ''' Returns this input's field from the shared network variable. A forced refresh reads the
        ''' variable's current value before the field is taken.
        ''' </summary>
        Public Function Read(forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
            Dim nv = GetNetworkVariable()
            If forceRefresh Then
                nv.Refresh()
            End If

            ' Several inputs share one variable, and the value field sits at Index modulo the
            ' values per variable. With 7 values per variable, input 9 reads node 2.
            Dim Index As Integer = Me.Index Mod GetCommonResource.NumberOfValuesPerNV

            Return nv.RootFieldNode.Nodes(Index).Value
        End Function

        ''' <summary>
        ''' Reports whether this input is in manual mode, from the same shared network variable.
        ''' </summary>
        Public Function IsManual(forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual
            Dim nv = GetNetworkVariable()
            If forceRefresh Then
                nv.Refresh()
            End If

            ' Manual flags follow all the value fields. With 7 values per variable, input 9 reads
            ' node 2 + 7 = 9.
            Dim Index As Integer = (Me.Index Mod GetCommonResource.NumberOfValuesPerNV) + GetCommonResource.NumberOfValuesPerNV


            Return CBool(nv.RootFieldNode.Nodes(Index).Value)
        End Function


        ''' <summary>
        ''' Marks this instance as a stub, so InternalSetupResource does not create the
        ''' common-resource association.
        ''' </summary>
        Public Sub SetupSynchronizationManagerResource() Implements ISynchronizationManagerResource.SetupSynchronizationManagerResource
            m_IsStub = True
        End Sub

        ''' <inheritdoc/>
        Private Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
            ' The present value always forces a refresh of the network variable.
            Return Me.Read(True)
        End Function
        ''' <inheritdoc/>
        Private Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
            ' The value is turned into text, then back into a Single for the formatter. Without a
            ' ResourceFormat, the raw text is returned.
            Dim val = CStr(IPresentValueHolder_GetValue())
            If ResourceFormat IsNot Nothing Then
                ' CSng parses the text, so a value that does not convert to a number throws here.
                val = ResourceFormat.GetFormattedText(CSng(val), Project)
            End If
            Return val
        End Function
        ''' <inheritdoc/>
        Private Function IPresentValueHolder_GetFormat() As PortFormat Implements IPresentValueHolder.GetFormat
            Return ResourceFormat
        End Function

        ''' <summary>
        ''' The include and exclude helpers only flip IncludeInBinaryStream. The properties stay in
        ''' the collection either way.
        ''' </summary>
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
        ''' Each listed group is included when it appears in the include list and excluded
        ''' otherwise. Contains compares the list references, not their contents.
        ''' </summary>
        Private Sub IncludeExcludePropertyGroupsFromBinaryStream(propertyGroups As List(Of ResourceProperty)(), propertyGoupsToInclude As List(Of List(Of ResourceProperty)))
            For Each group In propertyGroups
                ' Every group in allPropertyGroups gets an explicit setting, so groups selected
                ' earlier but not now are switched off.
                If propertyGoupsToInclude.Contains(group) Then
                    IncludePropertyGroupInBinaryStream(group)
                Else
                    ExcludePropertyGroupFromBinaryStream(group)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Chooses which property groups go into the binary stream, based on the profile version
        ''' and, for EEP 2.x, the conversion type. Properties outside these groups keep their own
        ''' settings.
        ''' </summary>
        Private Sub AdjustPropertyBinaryStream()

            Dim allPropertyGroups() As List(Of ResourceProperty) = New List(Of ResourceProperty)() {
                            EEP20PropertyGroup,
                            EEP2XPropertyGroup,
                            EEP2XLinearPropertyGroup,
                            EEP2XDigitalPropertyGroup,
                            EEP2XMultiStatePropertyGroup
            }
            Dim groupsToInclude As List(Of List(Of ResourceProperty)) = New List(Of List(Of ResourceProperty))()

            ' For example, an Org of &HA5 with conversion type 1 includes the EEP 2.x common group
            ' and the digital group. The EEP 2.0, linear and multistate groups are excluded.
            If ProfileVersion = EnOceanProfileVersion.V2x Then
                groupsToInclude.Add(EEP2XPropertyGroup)

                ' The conversion type is read as a Double, so the comparisons below expect an
                ' exact 0, 1 or 2.
                Dim convType As Double = EEP2X_ConversionType.Value

                If convType = 0 Then
                    groupsToInclude.Add(EEP2XLinearPropertyGroup)
                ElseIf convType = 1 Then
                    groupsToInclude.Add(EEP2XDigitalPropertyGroup)

                ElseIf convType = 2 Then
                    groupsToInclude.Add(EEP2XMultiStatePropertyGroup)

                Else
                    ' Any other conversion type stops stream preparation, so GetConfigurationData
                    ' fails for that configuration.
                    Throw New Exception("Unhandled convertion type")
                End If

            Else
                groupsToInclude.Add(EEP20PropertyGroup)
            End If

            ' Applies the selection to all five groups in one pass.
            IncludeExcludePropertyGroupsFromBinaryStream(allPropertyGroups, groupsToInclude)

        End Sub

        ''' <summary>
        ''' Only the Org values &amp;HF6, &amp;HD5 and &amp;HA5 select V2x. Any other value, such as
        ''' &amp;H07, selects V20.
        ''' </summary>
        Public Shared Function GetProfileVersionFromORG(org As Integer) As EnOceanProfileVersion
            Return If(System.Array.IndexOf(New Integer() {&HF6, &HD5, &HA5}, org) <> -1, EnOceanProfileVersion.V2x, EnOceanProfileVersion.V20)
        End Function

        Public Shared Function GetProfileVersionFromEEP(eep As Integer) As EnOceanProfileVersion
            Return GetProfileVersionFromORG(GetORGFromEEP(eep))
        End Function

        ''' <summary>
        ''' Returns the first byte of the array BinaryConverter produces for the EEP. That byte
        ''' becomes Org in ConfigureProperties.
        ''' </summary>
        Public Shared Function GetORGFromEEP(eep As Integer) As Integer
            Return BinaryConverter.GetBytes(eep)(0)
        End Function


    End Class
End Namespace
