' Models one wireless input on a Neuron Chip device. It holds an unbound configuration property
' that gets its structure only once set up, plus a separate 2-byte signed value node and a 1-byte
' mode bit field. The deserialization constructor only stores the SerializationInfo.
' InternalSetupResource must run later to apply the format, add the missing enum members, then
' restore the configuration, value, mode and commissioned flag from that store and Save. Raw
' device bytes arrive through the byte-array ReadConfigurationFromDevice overload, which also sets
' InputType. The owning wireless module is found either by searching module resources or from the
' module-select byte.
Imports Braretix.Gpl.Info.Resources
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.Drf
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Validation
Imports RALNEZO.Gpl.Info
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Platforms.Cylon

Namespace Configuration.NeuronChip

    <Serializable, System.ComponentModel.Description("Wireless Input"), IncludeInStatistics(True), LegacyTypeSupported(ResourceType.WirelessInput)>
    Public Class NeuronChipWirelessInputResource
        Inherits ConfigurableResource
        Implements IModifyValue
        Implements ICommissionnable
        Implements IValueHolder

#Region "NodeIndex"

        ''' <summary>
        ''' Positions of the child fields under ComInputConfig.RootFieldNode, used directly as
        ''' indexes into its Nodes collection, so the order must match the field order of the
        ''' applied format.
        ''' </summary>
        Public Enum NodeIndex
            ModuleSelect = 0
            DataSelect
            MinRange
            MaxRange
            Offset
            LinkButton 'hasUserLimit Bitfield (D0) for Wireless Inputs
            Reverse
            UseUSUnit
            SetpointIsOffset
        End Enum

#End Region

#Region "Fields"

        ''' <summary>
        ''' Besides its name, this value (14) is also the member value added to the module-select
        ''' enum as MODULE_14 during setup.
        ''' </summary>
        Public Const NumberOfWirelessInputConfig As Integer = 14
        Public Const WirelessInputConfigurationSize As Integer = 8
        Public Const ValueLength As Integer = 2
        Public Const ModeLength As Integer = 1

        ''' <summary>
        ''' Holds the deserialized data only between the deserialization constructor and
        ''' InternalSetupResource, which clears it once restored.
        ''' </summary>
        <NonSerialized>
        Private m_SerializedData As SerializationInfo
        <NonSerialized>
        Private m_InputType As WirelessModuleInputType
        ''' <summary>
        ''' Starts without a format; ChangeFormat in InternalSetupResource gives it fields, and the
        ''' NodeIndex lookups depend on that.
        ''' </summary>
        <NonSerialized>
        Private m_ComInputConfig As UnboundConfigurationProperty = New UnboundConfigurationProperty
        <NonSerialized>
        Private m_Value As ScalarTreeNode
        <NonSerialized>
        Private m_Mode As BitFieldTreeNode
        ''' <summary>
        ''' Not saved by default serialization; GetObjectData writes it explicitly under the "COM"
        ''' key.
        ''' </summary>
        <NonSerialized>
        Private m_Commissionned As Boolean
        ''' <summary>
        ''' Kept only in memory: GetObjectData does not write it, though its setter mirrors it into
        ''' the LinkButton field of the configuration.
        ''' </summary>
        <NonSerialized>
        Private m_IsOverrideUsed As Boolean

#End Region 'Fields

#Region "Properties"

        Public Property InputType As WirelessModuleInputType
            Get
                Return m_InputType
            End Get
            Set(ByVal value As WirelessModuleInputType)
                m_InputType = value
            End Set
        End Property

        Public ReadOnly Property ComInputConfig As UnboundConfigurationProperty
            Get
                Return m_ComInputConfig
            End Get
        End Property

        Public Property Value As ScalarTreeNode Implements IModifyValue.Value
            Get
                Return m_Value
            End Get
            Set(ByVal value As ScalarTreeNode)
                m_Value = value
            End Set
        End Property

        Public Property Mode As BitFieldTreeNode Implements IModifyValue.Mode
            Get
                Return m_Mode
            End Get
            Set(ByVal value As BitFieldTreeNode)
                m_Mode = value
            End Set
        End Property

        Public Property Commissionned As Boolean Implements ICommissionnable.Commissionned
            Get
                Return m_Commissionned
            End Get
            Set(ByVal value As Boolean)
                m_Commissionned = value
            End Set
        End Property

        Public Property IsOverrideUsed As Boolean
            Get
                Return m_IsOverrideUsed
            End Get
            Set(ByVal value As Boolean)
                m_IsOverrideUsed = value
                ' Before setup the configuration has no format and no fields to index, so only the
                ' flag is stored; afterwards True writes 1 and False writes 0 into the LinkButton
                ' field.
                If ComInputConfig.Format IsNot Nothing Then
                    CType(ComInputConfig.RootFieldNode.Nodes(NodeIndex.LinkButton), ObjectProperty).Value = Convert.ToInt32(value)
                End If

            End Set
        End Property

        Public Overrides Property Active As Boolean
            Get
                Return MyBase.Active
            End Get
            Set(value As Boolean)
                ' The incoming value is ignored and the base is always set to True, so this
                ' property cannot make the input inactive.
                MyBase.Active = True
            End Set
        End Property

#End Region 'Properties

#Region "Constructors"
        Public Sub New(index As Integer)
            MyBase.New(index)
            InitializeObjects()
        End Sub

        ''' <summary>
        ''' Only the input type is read here; the configuration, value and mode need the format
        ''' applied in InternalSetupResource, so the info is kept until then.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            InitializeObjects()
            m_SerializedData = info
            m_InputType = CType(m_SerializedData.GetInt32("IT"), WirelessModuleInputType)
        End Sub
#End Region 'Constructors

#Region "Methods"
        ''' <summary>
        ''' Called from both constructors so the value and mode nodes exist before GetObjectData or
        ''' setup touches their RawValue.
        ''' </summary>
        Private Sub InitializeObjects()
            ' ComInputConfig Definition Order:
            ' Index 0 : Module Select    - UCPTWirelessModChannel
            ' Index 1 : Input Module Select   - UCPTwirelessInputType
            ' Index 2 : Minimum           - SCPTminReceive FOR Mapping UCPT2
            ' Index 3 : Maximum           - SCPTmaxReceive FOR Mapping UCPT2
            ' Index 4 : Offset            - SCPToffset
            ' Index 5 : Link Button       - UCPTLinkButton - Bitfield for hasUserLimit
            ' Index 6 : Reverse           - reverseOp

            'KEY POINT: For the purpose of Wireless input, we declare an unbound property
            'because a Wireless Input Resource is within two different blocks(Wireless Sensor Module and
            ' Wireless Input) in the NXDO file for accounting for the index 0 for the Module Select index
            ' The property will be change ChangedFormat method

            ' RootFieldNode is wireless module select, e.g. 3 = 1st Wireless Module
            ' Sub Nodes is index of input select, e.g. 3 (RootFieldNode.Node(0)) = 1st Wireless Module; 0 (RootFieldNode.Node(1)) = 1st Module input

            'Mode Configuration Definition Order:
            'Bit 0: commissioned, Bit 1: IsublimitActif, Bit2: IsInterSw, Bit 3: Is Expired,
            'Bit 4 OnDemandRequest, Bit5: HasUsedSetpoint, Bit 6: UseUSUnit

            Dim holderInfo As UserNodeInfo = New UserNodeInfo()
            holderInfo.SetSize(1)
            ' The mode bit field is parented on this one-byte holder structure rather than on the
            ' configuration property.
            Dim holderStructure = New StructureTreeNode(Nothing, holderInfo, 1)
            Dim modeInfo = New UserNodeInfo()
            modeInfo.SetSize(1)
            m_Mode = New BitFieldTreeNode(holderStructure, modeInfo, 0, 1, 1, 0, 0, False, 7, 1)

            Dim info = New UserNodeInfo()
            info.SetSize(2)
            info.SetType(NodeType.SignedLong)
            ' The bounds -32768 to 32767 are the full range of the 2-byte SignedLong size set
            ' above.
            m_Value = New ScalarTreeNode(Nothing, info, -32768, 32767, 1, -2, 0)

        End Sub

        ''' <summary>
        ''' The keys written here ("IT", "CFG", "VALUE", "MODE", "COM") must match those read back
        ''' in the constructor and InternalSetupResource; value and mode bytes are stored as hex
        ''' strings.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("IT", CInt(m_InputType))

            info.AddValue("CFG", NeuronChipSerializer.Serialize(m_ComInputConfig))
            info.AddValue("VALUE", NeuronChipSerializer.ConvertByteArrayToHexString(m_Value.RawValue))
            info.AddValue("MODE", NeuronChipSerializer.ConvertByteArrayToHexString(m_Mode.RawValue))
            info.AddValue("COM", m_Commissionned)
        End Sub

        Protected Overrides Sub InternalSetupResource()
            ' Binds the configuration to the UCPTcomInputCfg type looked up with the device's
            ' program ID; the CType throws InvalidCastException if the platform's device is not a
            ' LonDevice.
            ComInputConfig.ChangeFormat(New TypeFormatInfo("UCPTcomInputCfg", FileScope.First, CType(DevicePlatform.Device, LonDevice).ProgramId))
            Dim inputTypeField As EnumTreeNode = TryCast(ComInputConfig.RootFieldNode.Nodes(NodeIndex.DataSelect), EnumTreeNode)
            If inputTypeField IsNot Nothing Then
                ' Adds member 7 named LUX to the data-select enum if the format lacks it; the
                ' ContainsKey check keeps repeated setups from adding it twice.
                If Not inputTypeField.Members.ContainsKey(7) Then
                    inputTypeField.AddMember(New EnumMemberInfo(7, "LUX"))
                End If
            End If
            Dim moduleRootField As EnumTreeNode = TryCast(ComInputConfig.RootFieldNode.Nodes(NodeIndex.ModuleSelect), EnumTreeNode)
            If moduleRootField IsNot Nothing Then
                ' Values 13, 14 and 15 are added to the module-select enum the same way, each only
                ' when absent.
                If Not moduleRootField.Members.ContainsKey(13) Then
                    moduleRootField.AddMember(New EnumMemberInfo(13, "MODULE_13"))
                End If
                If Not moduleRootField.Members.ContainsKey(NumberOfWirelessInputConfig) Then
                    moduleRootField.AddMember(New EnumMemberInfo(NumberOfWirelessInputConfig, "MODULE_14"))
                End If
                If Not moduleRootField.Members.ContainsKey(15) Then
                    moduleRootField.AddMember(New EnumMemberInfo(15, "MODULE_15"))
                End If
            End If

            ' Runs only after deserialization, and only once the format is applied, so Deserialize
            ' has fields to fill; clearing the stored info stops a later setup from overwriting
            ' newer edits, and Save commits the restored configuration.
            If m_SerializedData IsNot Nothing Then
                NeuronChipSerializer.Deserialize(m_ComInputConfig, m_SerializedData.GetString("CFG"))
                m_Value.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("VALUE"))
                m_Mode.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MODE"))
                m_Commissionned = m_SerializedData.GetBoolean("COM")
                m_SerializedData = Nothing
                Save()
            End If
        End Sub

        ''' <summary>
        ''' The platform overload does nothing; device configuration is supplied as raw bytes
        ''' through the overload below.
        ''' </summary>
        Public Overrides Sub ReadConfigurationFromDevice(platform As Model.Platforms.Platform)
        End Sub

        Public Overloads Sub ReadConfigurationFromDevice(configuration() As Byte)
            m_ComInputConfig.RawValue = configuration

            ' Takes the first byte of the data-select field; a byte matching none of the six cases
            ' leaves m_InputType unchanged.
            Select Case m_ComInputConfig.RootFieldNode.Nodes(NodeIndex.DataSelect).RawValue(0)
                Case WirelessModuleInputType.Temp
                    m_InputType = WirelessModuleInputType.Temp
                Case WirelessModuleInputType.Setpoint
                    m_InputType = WirelessModuleInputType.Setpoint
                Case WirelessModuleInputType.FanSpeed
                    m_InputType = WirelessModuleInputType.FanSpeed
                Case WirelessModuleInputType.Digital
                    m_InputType = WirelessModuleInputType.Digital
                Case WirelessModuleInputType.RH
                    m_InputType = WirelessModuleInputType.RH
                Case WirelessModuleInputType.Lux
                    m_InputType = WirelessModuleInputType.Lux
            End Select
        End Sub

        ''' <summary>
        ''' Save and Cancel act only on the configuration property; the value and mode nodes are not
        ''' affected.
        ''' </summary>
        Public Overrides Sub Save()
            m_ComInputConfig.Save()
        End Sub

        Public Overrides Sub Cancel()
            m_ComInputConfig.Cancel()
        End Sub

        Protected Overrides Sub InternalConfigureDevice(platform As Model.Platforms.Platform)
        End Sub

        Public Function GetModuleResource() As NeuronChipWirelessModuleResource
            ' Checks every module resource and returns the first one whose input at this
            ' resource's Index is this very instance, or Nothing if none matches.
            For Each mod1 As NeuronChipWirelessModuleResource In ResourceManager.GetResources(GetType(NeuronChipWirelessModuleResource), True)
                If mod1.GetWirelessInputResource(Index) Is Me Then
                    Return mod1
                End If
            Next

            Return Nothing
        End Function

        Public Function GetModuleResource(ByVal fromInputConfig As Boolean) As NeuronChipWirelessModuleResource
            If fromInputConfig Then
                ' The module-select byte minus 2 gives the module resource index: for example a
                ' byte of 3 looks up module index 1.
                Dim deviceModule = m_ComInputConfig.RootFieldNode.Nodes(NodeIndex.ModuleSelect).RawValue()
                Return CType(ResourceManager.GetResourceInfo(GetType(NeuronChipWirelessModuleResource), deviceModule(0) - 2), NeuronChipWirelessModuleResource)
            End If
            Return GetModuleResource()
        End Function
#End Region 'Methods

#Region "IValueHolder Implementation"

        Public Event ValueChanged As IValueHolder.ValueChangedEventHandler Implements IValueHolder.ValueChanged

        ''' <summary>
        ''' ValueChanged listeners run first, then the property-change notification for "Value".
        ''' </summary>
        Private Sub NotifyValueChanged() Implements IValueHolder.NotifyValueChanged
            OnValueChanged(EventArgs.Empty)

            OnPropertyChanged(New PropertyChangedEventArgs(Me, "Value"))
        End Sub

        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

#End Region 'IValueHolder Implementation

        ''' <summary>
        ''' Targets of any other type are ignored; only the raw configuration, value and mode bytes
        ''' are copied, not InputType, Commissionned or IsOverrideUsed, and the target then saves
        ''' its configuration.
        ''' </summary>
        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            Dim targetResource = TryCast(resource, NeuronChipWirelessInputResource)
            If targetResource IsNot Nothing Then
                targetResource.ComInputConfig.RawValue = ComInputConfig.RawValue
                targetResource.Value.RawValue = Value.RawValue
                targetResource.Mode.RawValue = Mode.RawValue
                targetResource.Save()
            End If
        End Sub
    End Class

End Namespace
