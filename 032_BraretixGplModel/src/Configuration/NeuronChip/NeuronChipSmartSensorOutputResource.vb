' Keeps the state of one smart sensor output: its output type, a com input configuration property,
' a two-byte signed value, a one-byte mode bit field and a commissioned flag. Serialization writes
' these under fixed keys, with the configuration as a serializer string and the value and mode as
' hex strings. Deserialization reads only the output type at once and keeps the SerializationInfo.
' InternalSetupResource later restores the rest, after the configuration has been given its
' device-specific format. Save and Cancel act only on the configuration property.
Imports System
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Linq
Imports System.ComponentModel

Imports Braretix.Gpl.Model.Platforms.ReadWrite
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Gpl.Model.Platforms

Namespace Configuration.NeuronChip
    ''' <summary>
    ''' Represents the Neuron Chip Smart Sensor Output resource.
    ''' </summary>
    <LegacyTypeSupported(ResourceType.SmartSensorOutput)>
    <Serializable>
    <Description("Smart Sensor Output")>
    Public Class NeuronChipSmartSensorOutputResource
        Inherits ConfigurableResource
        Implements IModifyValue, ICommissionnable, IValueHolder

#Region "Private/Protected Fields"
        Public Const NumberOfSmartSensorOutputConfig As Integer = 5
        Public Const SmartSensorOutputConfigurationSize As Integer = 8
        ''' <summary>
        ''' ValueLength sizes the value node and ModeLength the mode node in InitializeObjects, so
        ''' they must match the byte counts the raw values are restored from.
        ''' </summary>
        Public Const ValueLength As Integer = 2
        Public Const ModeLength As Integer = 1

        ''' <summary>
        ''' These keys are shared by GetObjectData and the restoring code, so renaming one breaks
        ''' reading of data written under the old key.
        ''' </summary>
        Private Const SerializationOutputTypeKey As String = "OTYPE"
        Private Const SerializationConfigurationKey As String = "CFG"
        Private Const SerializationValueKey As String = "VALUE"
        Private Const SerializationModeKey As String = "MODE"
        Private Const SerializationCommissionnedKey As String = "COM"

        ''' <summary>
        ''' Holds the deserialization info from the constructor until InternalSetupResource uses it
        ''' and sets it to Nothing, so a non-null value means a restore is still pending. All these
        ''' fields are NonSerialized because GetObjectData writes their contents explicitly.
        ''' </summary>
        <NonSerialized>
        Private m_SerializedData As SerializationInfo
        <NonSerialized>
        Private m_OutputType As SmartSensorOutputType
        <NonSerialized>
        Private m_ComInputConfig As UnboundConfigurationProperty = New UnboundConfigurationProperty()
        <NonSerialized>
        Private m_Value As ScalarTreeNode
        <NonSerialized>
        Private m_Mode As BitFieldTreeNode
        <NonSerialized>
        Private m_Commissionned As Boolean
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' Gets/sets the SSO type.
        ''' </summary>
        ''' <value>The SSO type.</value>
        Public Property OutputType As SmartSensorOutputType
            Get
                Return m_OutputType
            End Get
            Set(ByVal value As SmartSensorOutputType)
                m_OutputType = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the UCPT com input config.
        ''' </summary>
        ''' <value>The COM input config.</value>
        Public ReadOnly Property ComInputConfig As UnboundConfigurationProperty
            Get
                Return Me.m_ComInputConfig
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

#End Region

#Region "Events"
        ''' <summary>
        ''' Event published when a node value is modified.
        ''' </summary>
        Public Event ValueChanged As IValueHolder.ValueChangedEventHandler Implements IValueHolder.ValueChanged
#End Region

#Region "Constructor(s)"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="NeuronChipSmartSensorOutputResource"/> class.
        ''' </summary>
        ''' <param name="index">The PBID of the parent module.</param>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
            ' Both constructors build the value and mode nodes here, so the nodes always exist
            ' before RawValue or Value is assigned.
            Me.InitializeObjects()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="NeuronChipSmartSensorOutputResource"/> class.
        ''' </summary>
        ''' <param name="info">Serialization information.</param>
        ''' <param name="context">Serialization context.</param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            Me.InitializeObjects()
            ' Only the output type can be read now; the other fields wait for
            ' InternalSetupResource, because the configuration has no format until the device's
            ' program ID is known.
            Me.m_SerializedData = info
            Me.m_OutputType = CType(Me.m_SerializedData.GetInt32(SerializationOutputTypeKey), SmartSensorOutputType)
        End Sub

        ''' <summary>
        ''' Initialize objects and properties of this instance.
        ''' </summary>
        Private Sub InitializeObjects()
            ' The mode bit field hangs under a one-byte structure node with no parent of its own.
            Dim modeNodeInfo = New UserNodeInfo()
            modeNodeInfo.SetSize(ModeLength)
            Dim baseModeNode = New StructureTreeNode(Nothing, modeNodeInfo, 1)

            Dim bitsModeNodeInfo = New UserNodeInfo()
            bitsModeNodeInfo.SetSize(ModeLength)
            Me.m_Mode = New BitFieldTreeNode(baseModeNode, bitsModeNodeInfo, 0, 1, 1, 0, 0, False, 7, ModeLength)

            Dim valueNodeInfo = New UserNodeInfo
            valueNodeInfo.SetSize(ValueLength)
            valueNodeInfo.SetType(NodeType.SignedLong)
            ' The value is a two-byte signed node whose range is Short.MinValue to Short.MaxValue,
            ' that is -32768 to 32767.
            Me.m_Value = New ScalarTreeNode(Nothing, valueNodeInfo, Short.MinValue, Short.MaxValue, 1, -2, 0)
        End Sub

#End Region

#Region "Overrides"
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' The enum is stored as its integer, which the deserialization constructor casts back
            ' to SmartSensorOutputType.
            info.AddValue(SerializationOutputTypeKey, CInt(Me.m_OutputType))
            info.AddValue(SerializationConfigurationKey, NeuronChipSerializer.Serialize(Me.m_ComInputConfig))
            ' The raw bytes go in as hex text, e.g. the two value bytes, and InternalSetupResource
            ' turns that text back into a byte array of the same length.
            info.AddValue(SerializationValueKey, NeuronChipSerializer.ConvertByteArrayToHexString(Me.m_Value.RawValue))
            info.AddValue(SerializationModeKey, NeuronChipSerializer.ConvertByteArrayToHexString(Me.m_Mode.RawValue))
            info.AddValue(SerializationCommissionnedKey, Me.m_Commissionned)
        End Sub

        ''' <inheritdoc></inheritdoc>
        Protected Overrides Sub InternalSetupResource()
            ' The format is looked up by type name and the device's program ID, which is why this
            ' runs at setup rather than at construction.
            Me.m_ComInputConfig.ChangeFormat(New TypeFormatInfo("UCPTcomInputCfg", FileScope.First, CType(DevicePlatform.Device, LonDevice).ProgramId))
            ' If the root's second field is an enum, member 6 "HVAC_MODE" is added to it. The
            ' ContainsKey check keeps repeated setups from adding it twice. Adding it before
            ' deserializing lets a stored 6 match a member.
            Dim node As EnumTreeNode = TryCast(Me.m_ComInputConfig.RootFieldNode.Nodes(1), EnumTreeNode)
            If (Not node Is Nothing AndAlso Not node.Members.ContainsKey(6)) Then
                node.AddMember(New EnumMemberInfo(6, "HVAC_MODE"))
            End If
            ' The restore runs once. Clearing m_SerializedData stops later setups from reapplying
            ' stale data, and Save then commits the restored configuration.
            If (Not Me.m_SerializedData Is Nothing) Then
                NeuronChipSerializer.Deserialize(Me.m_ComInputConfig, Me.m_SerializedData.GetString(SerializationConfigurationKey))
                Me.m_Value.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(Me.m_SerializedData.GetString(SerializationValueKey))
                Me.m_Mode.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(Me.m_SerializedData.GetString(SerializationModeKey))
                Me.m_Commissionned = Me.m_SerializedData.GetBoolean(SerializationCommissionnedKey)
                Me.m_SerializedData = Nothing
                Me.Save()
            End If
        End Sub

        ''' <summary>
        ''' Unsupported behavior.
        ''' </summary>
        Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platform)
        End Sub

        ''' <inheritdoc></inheritdoc>
        Public Overrides Sub Save()
            ' Only the com input configuration is staged; value, mode, output type and
            ' commissioned flag take effect as soon as they are set.
            Me.m_ComInputConfig.Save()
        End Sub

        ''' <inheritdoc></inheritdoc>
        Public Overrides Sub Cancel()
            Me.m_ComInputConfig.Cancel()
        End Sub

        ''' <inheritdoc></inheritdoc>
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)
        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Gets the smart sensor module resource associated with this resource.
        ''' </summary>
        ''' <returns>The smart sensor module.</returns>
        Public Function GetModuleResource() As NeuronChipSmartSensorModuleResource
            ' Searches every smart sensor module resource and returns the one whose output at this
            ' Index is this same instance, by reference. It returns Nothing when no module holds
            ' it.
            For Each resource As NeuronChipSmartSensorModuleResource In Me.ResourceManager.GetResources(GetType(NeuronChipSmartSensorModuleResource), True)
                If (resource.GetSmartSensorOutputResource(Me.Index) Is Me) Then
                    Return resource
                End If
            Next
            Return Nothing
        End Function

        ''' <inheritdoc />
        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            ' A target of another type is left unchanged. For a matching target, the
            ' configuration, mode, value and output type are copied and the target is saved. The
            ' commissioned flag is not part of the copy.
            Dim res = TryCast(resource, NeuronChipSmartSensorOutputResource)
            If (Not res Is Nothing) Then
                Me.m_ComInputConfig.CopyTo(res.m_ComInputConfig)
                res.m_Mode.Value = Me.m_Mode.Value
                res.m_Value.Value = Me.m_Value.Value
                res.OutputType = Me.m_OutputType
                res.Save()
            End If
        End Sub

#End Region

#Region "Events Raise Method(s)"
        ''' <inheritdoc></inheritdoc>
        Private Sub NotifyValueChanged() Implements IValueHolder.NotifyValueChanged
            ' ValueChanged is raised first, then PropertyChanged naming Value.
            Me.OnValueChanged(EventArgs.Empty)
            Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, NameOf(Value)))
        End Sub

        ''' <summary>
        ''' Raises the <see cref="E:ValueChanged" /> event.
        ''' </summary>
        ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub
#End Region

    End Class

End Namespace
