' Models an enumeration variable resource as two edit nodes: a one-byte signed value and a
' bit-field mode node parented under a one-byte structure node. Each constructor builds both nodes
' through InitializeObjects. After deserialization, InternalSetupResource loads their raw bytes
' once from the kept SerializationInfo and commits them. Save commits edits and Cancel reverts
' them; CopyTo pushes both values into another instance of this class, and InternalConfigureDevice
' sends them to an online NeuronChip platform through ModifyResourceMode. Reading back from the
' device does nothing here.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Configuration
Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.NeuronChip

    <Serializable()>
    <Description("Variable Enum")>
    <LegacyTypeSupported(ResourceType.EnumVariable)>
    Public Class NeuronChipVariableEnum
        Inherits NeuronChipVariableResource
        Implements IModifyValue

        ''' <summary>
        ''' ValueLength agrees with the one-byte size given to the value node in InitializeObjects.
        ''' </summary>
        Public Const ValueLength As Integer = 1
        Public Const ModeLength As Integer = 1
        Public Const NumberOfEnumVariable = 27

        ''' <summary>
        ''' Not serialized directly: InitializeObjects rebuilds the nodes, and their bytes travel as
        ''' hex strings through GetObjectData.
        ''' </summary>
        <NonSerialized()>
        Private m_Value As ScalarTreeNode

        <NonSerialized()>
        Private m_Mode As BitFieldTreeNode

        <NonSerialized()>
        Private m_SerializedData As SerializationInfo

        Public Sub New(index As Integer)
            MyBase.New(index)
            InitializeObjects()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            InitializeObjects()
            m_SerializedData = info
        End Sub

        ''' <summary>
        ''' Exposed through IModifyValue so shared code can edit the node; InitializeObjects assigns
        ''' through this setter.
        ''' </summary>
        Public Property Value As ScalarTreeNode Implements IModifyValue.Value
            Get
                Return m_Value
            End Get
            Set(newValue As ScalarTreeNode)
                m_Value = newValue
            End Set
        End Property

        Public Property Mode As BitFieldTreeNode Implements IModifyValue.Mode
            Get
                Return m_Mode
            End Get
            Set(newValue As BitFieldTreeNode)
                m_Mode = newValue
            End Set
        End Property

        Private Sub InitializeObjects()
            ' Structure config
            Dim structureInfo As New Drf.UserNodeInfo()
            structureInfo.SetSize(1)
            ' The structure node is held in no field; it is only passed as Mode's parent.
            Dim [structure] As New StructureTreeNode(Nothing, structureInfo, 1)

            ' Mode
            Dim modeinfo As New Drf.UserNodeInfo
            modeinfo.SetSize(1)
            Mode = New BitFieldTreeNode([structure], modeinfo, 0, 1, 1, 0, 0, False, 7, 1)

            ' Value
            Dim valueInfo As New Drf.UserNodeInfo()
            valueInfo.SetSize(1)
            valueInfo.SetType(CByte(Drf.NodeType.SignedChar))
            ' Value is not placed under the structure node, and its limits are the signed byte
            ' range, -128 to 127.
            Value = New Drf.ScalarTreeNode(Nothing, valueInfo, SByte.MinValue, SByte.MaxValue, 1, 0, 0)
        End Sub

        Protected Overrides Sub InternalSetupResource()
            If (m_SerializedData IsNot Nothing) Then
                CType(Value, TreeNodeBase).RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("VALUE"))
                Mode.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MODE"))
                ' Cleared before Save, so a later setup call cannot reload the stored bytes over
                ' newer edits.
                m_SerializedData = Nothing
                Save()
            End If
        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' The keys "VALUE" and "MODE" must match the ones read in InternalSetupResource.
            info.AddValue("VALUE", NeuronChipSerializer.ConvertByteArrayToHexString(CType(Value, TreeNodeBase).RawValue))
            info.AddValue("MODE", NeuronChipSerializer.ConvertByteArrayToHexString(Mode.RawValue))
        End Sub

        ''' <summary>
        ''' Left empty, so reading from a device leaves both nodes unchanged for this resource type.
        ''' </summary>
        Public Overrides Sub ReadConfigurationFromDevice(platform As Platforms.Platform)
            'Nothing here
        End Sub

        Public Overrides Sub Save()
            Value.Save()
            Mode.Save()
        End Sub

        Public Overrides Sub Cancel()
            CType(Value, TreeNodeBase).Cancel()
            Mode.Cancel()
        End Sub

        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            ' Any other resource type is ignored without copying anything.
            If (TypeOf resource Is NeuronChipVariableEnum) Then
                Dim numevar As NeuronChipVariableEnum = CType(resource, NeuronChipVariableEnum)

                ' Apply new value
                numevar.Value.Value = Value.Value
                numevar.Mode.Value = Mode.Value

                ' Save
                numevar.Mode.Save()
                numevar.Value.Save()
                ' Both values are assigned, then committed with mode before value, and only then
                ' are the target's listeners told, so handlers see the saved values.
                numevar.NotifyValueChanged()
            End If
        End Sub

        Protected Overrides Sub InternalConfigureDevice(platform As Platform)
            If (platform.DeviceIsOnline) Then
                ' When the device is offline, nothing is sent and no error is raised.
                CType(platform, NeuronChipPlatform).ModifyResourceMode(GetType(NeuronChipVariableEnum), Index, Value.Value, Mode.Value)
            End If
        End Sub

    End Class

End Namespace
