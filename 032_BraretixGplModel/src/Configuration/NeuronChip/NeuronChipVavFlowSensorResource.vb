' Holds the flow sensor configuration of a VAV controller on a Neuron Chip device as a set of
' unbound configuration properties, and moves it between the project model, serialized storage and
' the live device. InitializeObjects gathers all the properties into one container, so Save and
' Cancel act on them together. After deserialization the constructor only keeps the
' SerializationInfo; InternalSetupResource then gives each property its format, loads the saved
' hex strings into it and discards the info. On the device, the flow unit travels as raw bytes
' through an FTP file transfer, and the other values travel through configuration properties of
' named network variables and of the free program object. Choosing a flow format updates the flow
' unit and pushes the matching port format onto every FlowSensor block that uses the resource.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration.NeuronChip.NeuronChipSerializer
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Unbound
Imports NLog

Namespace Configuration.NeuronChip

    ''' <summary>
    ''' All fields are NonSerialized, so their state is serialized only through the explicit keys
    ''' written in GetObjectData and read back in InternalSetupResource.
    ''' </summary>
    <Serializable()>
    <ComponentModel.Description("Flow Sensor")>
    <LegacyTypeSupported(ResourceType.FlowSensor)>
    Public Class NeuronChipVavFlowSensorResource
        Inherits ConfigurableResource
        Implements INetworkVariableChangeableType

        ''' <summary>
        ''' The flow unit sits at offset 6 of device file 16. ConfigurationSize sets how many bytes
        ''' a read requests, while writes send the whole flow-unit raw value.
        ''' </summary>
        Private Const ConfigurationSize As Integer = 1
        Private Const ConfigurationOffset As Integer = 6

        ''' <summary>
        ''' Values follow declaration order (0, 1, 2). The balancing mode property is an enumeration
        ''' node, and a new resource defaults it to 2, the position of HiPointsCalibration.
        ''' </summary>
        Public Enum BalancingModes
            Kfactor
            PitotFactorAndDuctArea
            HiPointsCalibration
        End Enum

        ''' <summary>
        ''' Values 0, 1 and 2 follow declaration order. They are what the flow-unit property stores
        ''' and what the value read from file 16 is compared against.
        ''' </summary>
        Public Enum FlowUnits
            CFM
            LS
            M3H
        End Enum

        ''' <summary>
        ''' Each configuration value lives in its own property object, created with the instance.
        ''' Formats are assigned only in InternalSetupResource, which sets them before any raw value
        ''' is loaded.
        ''' </summary>
        <NonSerialized()>
        Private m_FlowUnit As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_NominalAirFlow As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_KFactor As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_DuctArea As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_PitotFactor As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_BalancingMode As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_VVTMode As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_DifferentialPressureMaxSendTime As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_DifferentialPressureMinSendTime As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_AirFlowMaxSendTime As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_AirFlowMinSendTime As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_FlowSetPointMaxSendTime As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_FlowSetPointMinSendTime As New UnboundConfigurationProperty
        ''' <summary>
        ''' Set through the NvType property or from the serialized Type key; in this class it is
        ''' otherwise only copied and serialized.
        ''' </summary>
        <NonSerialized()>
        Private m_NvType As TypeFormatInfo
        ''' <summary>
        ''' The deserialization and device-read paths assign this field directly instead of using
        ''' the Format setter, so the flow unit is not recomputed from the format name on those
        ''' paths.
        ''' </summary>
        <NonSerialized()>
        Private m_Format As TypeFormatInfo
        ''' <summary>
        ''' Holds all thirteen properties, filled once by InitializeObjects; Save and Cancel
        ''' delegate to it.
        ''' </summary>
        <NonSerialized()>
        Private m_AllCps As New UnboundDataEntityContainer
        ''' <summary>
        ''' Non-Nothing only between the deserialization constructor and the first
        ''' InternalSetupResource run, which clears it so the saved values are applied once.
        ''' </summary>
        <NonSerialized()>
        Private m_SerializedData As SerializationInfo

        Public Property NvType As TypeFormatInfo Implements INetworkVariableChangeableType.NvType
            Get
                Return m_NvType
            End Get
            Set(Value As TypeFormatInfo)
                m_NvType = Value
            End Set
        End Property

        Public Property Format As TypeFormatInfo Implements INetworkVariableChangeableType.Format
            Get
                Return m_Format
            End Get
            Set(value As TypeFormatInfo)
                m_Format = value
                If m_Format Is Nothing Then Return
                ' Only these three format names change the flow unit, compared ignoring case. Any
                ' other name, or Nothing, leaves m_FlowUnit unchanged.
                If String.Equals(m_Format.FormatName, "SNVT_flow#SI", StringComparison.InvariantCultureIgnoreCase) Then
                    ' Example: a format named snvt_flow#si also matches here and stores
                    ' FlowUnits.LS, which is 1.
                    m_FlowUnit.Value = FlowUnits.LS
                ElseIf String.Equals(m_Format.FormatName, "SNVT_flow#US", StringComparison.InvariantCultureIgnoreCase) Then
                    m_FlowUnit.Value = FlowUnits.CFM
                ElseIf String.Equals(m_Format.FormatName, "UNVT_flow#SI_m3h", StringComparison.InvariantCultureIgnoreCase) Then
                    m_FlowUnit.Value = FlowUnits.M3H
                End If
            End Set
        End Property

        ''' <summary>
        ''' These getters return the live property objects, so callers change values in place on
        ''' them.
        ''' </summary>
        Public ReadOnly Property NominalAirFlow As UnboundConfigurationProperty
            Get
                Return m_NominalAirFlow
            End Get
        End Property

        Public ReadOnly Property KFactor As UnboundConfigurationProperty
            Get
                Return m_KFactor
            End Get
        End Property

        Public ReadOnly Property DuctArea As UnboundConfigurationProperty
            Get
                Return m_DuctArea
            End Get
        End Property

        Public ReadOnly Property PitotFactor As UnboundConfigurationProperty
            Get
                Return m_PitotFactor
            End Get
        End Property

        Public ReadOnly Property BalancingMode As UnboundConfigurationProperty
            Get
                Return m_BalancingMode
            End Get
        End Property

        Public ReadOnly Property VVTMode As UnboundConfigurationProperty
            Get
                Return m_VVTMode
            End Get
        End Property

        Public ReadOnly Property DifferentialPressureMaxSendTime As UnboundConfigurationProperty
            Get
                Return m_DifferentialPressureMaxSendTime
            End Get
        End Property

        Public ReadOnly Property DifferentialPressureMinSendTime As UnboundConfigurationProperty
            Get
                Return m_DifferentialPressureMinSendTime
            End Get
        End Property

        Public ReadOnly Property AirFlowMaxSendTime As UnboundConfigurationProperty
            Get
                Return m_AirFlowMaxSendTime
            End Get
        End Property

        Public ReadOnly Property AirFlowMinSendTime As UnboundConfigurationProperty
            Get
                Return m_AirFlowMinSendTime
            End Get
        End Property

        Public ReadOnly Property FlowSetpointMaxSendTime As UnboundConfigurationProperty
            Get
                Return m_FlowSetPointMaxSendTime
            End Get
        End Property

        Public ReadOnly Property FlowSetpointMinSendTime As UnboundConfigurationProperty
            Get
                Return m_FlowSetPointMinSendTime
            End Get
        End Property

        Public ReadOnly Property FlowUnit As UnboundConfigurationProperty
            Get
                Return m_FlowUnit
            End Get
        End Property

        Public Overrides Property ResourceFormat As PortFormat
            Get
                Return MyBase.ResourceFormat
            End Get
            Set(value As PortFormat)
                ' Besides storing the format in the base class, this hands it to the FlowOutput of
                ' each FlowSensor block listed among the resource users; users of any other type
                ' are skipped.
                MyBase.ResourceFormat = value
                For Each user As ResourceUserInfo In ResourceUsers
                    Dim block = TryCast(user.User, FlowSensor)
                    If block IsNot Nothing Then
                        block.FlowOutput.Format = value
                    End If
                Next
            End Set
        End Property

        ''' <summary>
        ''' Used for a freshly created resource; its properties have no format until
        ''' InternalSetupResource runs.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
            InitializeObjects()
        End Sub

        ''' <summary>
        ''' The base restores its own state, but this class's values can't be decoded yet because
        ''' the properties have no formats, so the info is kept for InternalSetupResource.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            InitializeObjects()

            m_SerializedData = info
        End Sub

        ''' <summary>
        ''' Both constructors call this, so the container always references the same property
        ''' objects that the fields point to.
        ''' </summary>
        Private Sub InitializeObjects()
            m_AllCps.DataEntities.Add(m_NominalAirFlow)
            m_AllCps.DataEntities.Add(m_KFactor)
            m_AllCps.DataEntities.Add(m_DifferentialPressureMaxSendTime)
            m_AllCps.DataEntities.Add(m_DifferentialPressureMinSendTime)
            m_AllCps.DataEntities.Add(m_AirFlowMaxSendTime)
            m_AllCps.DataEntities.Add(m_AirFlowMinSendTime)
            m_AllCps.DataEntities.Add(m_FlowSetPointMaxSendTime)
            m_AllCps.DataEntities.Add(m_FlowSetPointMinSendTime)
            m_AllCps.DataEntities.Add(m_FlowUnit)
            m_AllCps.DataEntities.Add(m_DuctArea)
            m_AllCps.DataEntities.Add(m_PitotFactor)
            m_AllCps.DataEntities.Add(m_BalancingMode)
            m_AllCps.DataEntities.Add(m_VVTMode)
        End Sub

        ''' <summary>
        ''' Assigns every property its data format, then loads values either from pending serialized
        ''' data or, for a new resource, from defaults, and saves in both cases. A resource that is
        ''' neither deserialized nor new keeps whatever its properties hold.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            m_NominalAirFlow.ChangeFormat(New TypeFormatInfo("SCPTnomAirFlow#SI"))
            ' The k factor format is resolved against the device program id, so
            ' DevicePlatform.Device must be a LonDevice here or the DirectCast throws
            ' InvalidCastException.
            m_KFactor.ChangeFormat(New TypeFormatInfo("UCPTkfactor#SI", FileScope.First, DirectCast(DevicePlatform.Device, LonDevice).ProgramId))
            ' The three max send times share one format, and the three min send times share
            ' another.
            m_DifferentialPressureMaxSendTime.ChangeFormat(New TypeFormatInfo("SCPTmaxSendTime"))
            m_DifferentialPressureMinSendTime.ChangeFormat(New TypeFormatInfo("SCPTminSendTime"))
            m_AirFlowMaxSendTime.ChangeFormat(New TypeFormatInfo("SCPTmaxSendTime"))
            m_AirFlowMinSendTime.ChangeFormat(New TypeFormatInfo("SCPTminSendTime"))
            m_FlowSetPointMaxSendTime.ChangeFormat(New TypeFormatInfo("SCPTmaxSendTime"))
            m_FlowSetPointMinSendTime.ChangeFormat(New TypeFormatInfo("SCPTminSendTime"))
            m_FlowUnit.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedLong))
            m_DuctArea.ChangeFormat(New TypeFormatInfo("SNVT_area#SI"))
            m_PitotFactor.ChangeFormat(New TypeFormatInfo(NodeType.Float))
            m_BalancingMode.ChangeFormat(New TypeFormatInfo(NodeType.Enumeration))
            m_VVTMode.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))

            ' Each saved hex string is turned back into bytes and applied as a raw value, which
            ' the format set just above interprets.
            If m_SerializedData IsNot Nothing Then
                ' These keys must match the ones written in GetObjectData;
                ' SerializationInfo.GetString throws SerializationException when a key is absent.
                m_DifferentialPressureMaxSendTime.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("DPMax"))
                m_DifferentialPressureMinSendTime.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("DPMin"))
                m_AirFlowMaxSendTime.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("AFMax"))
                m_AirFlowMinSendTime.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("AFMin"))
                m_FlowSetPointMaxSendTime.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("FSMax"))
                m_FlowSetPointMinSendTime.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("FSMin"))
                m_NominalAirFlow.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("NAF"))
                m_KFactor.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("KFAC"))
                m_FlowUnit.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("FU"))
                m_DuctArea.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("DA"))
                m_PitotFactor.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("PF"))
                m_BalancingMode.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("BM"))
                m_VVTMode.RawValue = ConvertHexStringToByteArray(m_SerializedData.GetString("VVTM"))

                ' An empty string means no type was set, mirroring GetObjectData, which writes
                ' String.Empty for Nothing.
                Dim type = m_SerializedData.GetString("Type")
                If Not String.IsNullOrEmpty(type) Then
                    m_NvType = New TypeFormatInfo(type)
                End If

                Dim formatText = m_SerializedData.GetString("Format")
                If Not String.IsNullOrEmpty(formatText) Then
                    ' This assigns the field, not the Format property, so the flow unit just
                    ' restored from the FU key is not overwritten from the format name.
                    m_Format = New TypeFormatInfo(formatText)
                    If m_Format IsNot Nothing Then
                        ' Assigning through the property also pushes the rebuilt format onto the
                        ' flow sensor blocks that use this resource.
                        ResourceFormat = New DrfFormat(m_Format)
                    End If
                End If

                ' Cleared before Save so a later setup call does not apply the same values again.
                m_SerializedData = Nothing
                Save()

            ElseIf IsNew Then
                ' Defaults for a new resource only; balancing mode 2 is HiPointsCalibration by
                ' enum position.
                m_PitotFactor.Value = 1
                m_BalancingMode.Value = 2
                m_NominalAirFlow.Value = 422
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Interface entry point; it always bases the flow format on the project's measurement
        ''' system.
        ''' </summary>
        Public Sub SetResourceFormat() Implements INetworkVariableChangeableType.SetResourceFormat
            SetResourceFormat(True)
        End Sub

        ''' <summary>
        ''' With useProjectMeasurementSystem False, the current Format is kept and only reapplied.
        ''' Example: in a Metric project, Format becomes SNVT_flow#SI and its setter stores
        ''' FlowUnits.LS; the DRF format is then built from it, everything is saved, and the flow
        ''' unit is written to the device.
        ''' </summary>
        Public Sub SetResourceFormat(useProjectMeasurementSystem As Boolean)

            If useProjectMeasurementSystem Then
                If ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                    Format = New TypeFormatInfo("SNVT_flow#SI")
                Else
                    ' Any measurement system other than Metric selects the US format.
                    Format = New TypeFormatInfo("SNVT_flow#US")
                End If
            End If

            ' With no format, nothing is saved or sent.
            If Format IsNot Nothing Then
                ResourceFormat = New DrfFormat(Format)
                ' The DirectCast relies on ResourceFormat returning the DrfFormat just assigned.
                DirectCast(ResourceFormat, DrfFormat).AutoSelect = False
                Save()

                ' SendFlowUnit writes only when the device is online; offline, the change stays in
                ' the model.
                SendFlowUnit(DevicePlatform)
            End If
        End Sub

        ''' <summary>
        ''' Values are copied through Value, not RawValue. Setting r.Format can change the target's
        ''' flow unit, but FlowUnit.Value is copied last, so the target ends with this resource's
        ''' unit. For a target of another type, only the base copy runs.
        ''' </summary>
        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            Dim r = TryCast(resource, NeuronChipVavFlowSensorResource)
            If r IsNot Nothing Then
                r.NvType = NvType
                r.Format = Format
                r.ResourceFormat = ResourceFormat
                r.NominalAirFlow.Value = NominalAirFlow.Value
                r.KFactor.Value = KFactor.Value
                r.DuctArea.Value = DuctArea.Value
                r.PitotFactor.Value = PitotFactor.Value
                r.BalancingMode.Value = BalancingMode.Value
                r.VVTMode.Value = VVTMode.Value
                r.DifferentialPressureMaxSendTime.Value = DifferentialPressureMaxSendTime.Value
                r.DifferentialPressureMinSendTime.Value = DifferentialPressureMinSendTime.Value
                r.AirFlowMaxSendTime.Value = AirFlowMaxSendTime.Value
                r.AirFlowMinSendTime.Value = AirFlowMinSendTime.Value
                r.FlowSetpointMaxSendTime.Value = FlowSetpointMaxSendTime.Value
                r.FlowSetpointMinSendTime.Value = FlowSetpointMinSendTime.Value
                r.FlowUnit.Value = FlowUnit.Value
            End If
            MyBase.CopyTo(resource)
        End Sub

        ''' <summary>
        ''' Each property is stored as the hex text of its raw bytes under a short key. The type and
        ''' format are stored by full name, with String.Empty standing for Nothing.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("DPMax", ConvertByteArrayToHexString(m_DifferentialPressureMaxSendTime.RawValue))
            info.AddValue("DPMin", ConvertByteArrayToHexString(m_DifferentialPressureMinSendTime.RawValue))
            info.AddValue("AFMax", ConvertByteArrayToHexString(m_AirFlowMaxSendTime.RawValue))
            info.AddValue("AFMin", ConvertByteArrayToHexString(m_AirFlowMinSendTime.RawValue))
            info.AddValue("FSMax", ConvertByteArrayToHexString(m_FlowSetPointMaxSendTime.RawValue))
            info.AddValue("FSMin", ConvertByteArrayToHexString(m_FlowSetPointMinSendTime.RawValue))
            info.AddValue("FU", ConvertByteArrayToHexString(m_FlowUnit.RawValue))
            info.AddValue("NAF", ConvertByteArrayToHexString(m_NominalAirFlow.RawValue))
            info.AddValue("KFAC", ConvertByteArrayToHexString(m_KFactor.RawValue))
            info.AddValue("DA", ConvertByteArrayToHexString(m_DuctArea.RawValue))
            info.AddValue("PF", ConvertByteArrayToHexString(m_PitotFactor.RawValue))
            info.AddValue("BM", ConvertByteArrayToHexString(m_BalancingMode.RawValue))
            info.AddValue("VVTM", ConvertByteArrayToHexString(m_VVTMode.RawValue))
            If m_NvType IsNot Nothing Then
                info.AddValue("Type", m_NvType.FullTypeName)
            Else
                info.AddValue("Type", String.Empty)
            End If
            If m_Format IsNot Nothing Then
                info.AddValue("Format", m_Format.FullFormatName)
            Else
                info.AddValue("Format", String.Empty)
            End If
        End Sub

        ''' <summary>
        ''' The single-argument overload always reads the nominal air flow and k factor as well.
        ''' </summary>
        Public Overrides Sub ReadConfigurationFromDevice(platform As Platform)
            ReadConfigurationFromDevice(platform, True)
        End Sub

        ''' <summary>
        ''' Reads the flow unit from file 16 and derives m_Format from it. It then reads the send
        ''' times from three network variables, optionally the nominal air flow and k factor, and
        ''' the VVT mode, and saves. On any failure it logs and rethrows without calling Save, so
        ''' values assigned before the failure stay in the properties unsaved.
        ''' </summary>
        Public Overloads Sub ReadConfigurationFromDevice(platform As Platform, readVAVUniqueParameters As Boolean)
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavFlowSensorResource_ReadConfigurationFromDevice_ReadingConfig)
            Try

                ' This reads from the same file and offset that ConfigureDevice and SendFlowUnit
                ' write to.
                Dim transfer As New FileTransfer
                transfer.FileIndex = 16
                transfer.StartPosition = ConfigurationOffset
                transfer.ReadBufferLength = ConfigurationSize
                DirectCast(platform.Device, LonDevice).ReadFtpFile(transfer)

                ' The buffer takes the length of the current flow-unit raw value and is filled
                ' from the start of the received data, so the raw value keeps its size.
                Dim value(m_FlowUnit.RawValue.Length - 1) As Byte
                Array.Copy(transfer.Data, 0, value, 0, m_FlowUnit.RawValue.Length)
                m_FlowUnit.RawValue = value

                ' Example: a stored value of 2 matches FlowUnits.M3H and selects the m3/h format;
                ' any value outside 0 to 2 falls back to the SI format. ResourceFormat is not
                ' rebuilt here.
                If m_FlowUnit.Value = FlowUnits.LS Then
                    m_Format = New TypeFormatInfo("SNVT_flow#SI")
                ElseIf m_FlowUnit.Value = FlowUnits.CFM Then
                    m_Format = New TypeFormatInfo("SNVT_flow#US")
                ElseIf m_FlowUnit.Value = FlowUnits.M3H Then
                    ' Only this format is resolved against the device program id, as the k factor
                    ' format is.
                    m_Format = New TypeFormatInfo("UNVT_flow#SI_m3h", FileScope.First, DirectCast(platform.Device, LonDevice).ProgramId)
                Else
                    m_Format = New TypeFormatInfo("SNVT_flow#SI")
                End If

                'This part needs to be synchronized with the param order in function ConfiguraVavUniqueParameters
                'If there are any update here, they need to be done there as well.
                Dim nv As INetworkVariable = DirectCast(DirectCast(platform, NeuronChipPlatform).Device, RootEntity).GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoDiffPressure")
                ' Each of the three network variables holds its max and min send times as
                ' configuration properties looked up by type indexes 49 and 52; Refresh(False)
                ' runs before the raw bytes are copied.
                Dim param As IConfigurationProperty = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False)
                param.Refresh(False)
                m_DifferentialPressureMaxSendTime.RawValue = param.RawValue
                param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False)
                param.Refresh(False)
                m_DifferentialPressureMinSendTime.RawValue = param.RawValue
                nv = DirectCast(DirectCast(platform, NeuronChipPlatform).Device, RootEntity).GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoAirFlow")
                param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False)
                param.Refresh(False)
                m_AirFlowMaxSendTime.RawValue = param.RawValue
                param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False)
                param.Refresh(False)
                m_AirFlowMinSendTime.RawValue = param.RawValue
                nv = DirectCast(DirectCast(platform, NeuronChipPlatform).Device, RootEntity).GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoFlowSetpoint")
                param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False)
                param.Refresh(False)
                m_FlowSetPointMaxSendTime.RawValue = param.RawValue
                param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False)
                param.Refresh(False)
                m_FlowSetPointMinSendTime.RawValue = param.RawValue

                ' When False, m_NominalAirFlow and m_KFactor keep their current values.
                If readVAVUniqueParameters Then
                    ReadVAVUniqueParametersFromDevice(platform)
                End If

                ' The VVT mode has no property of its own on the device; it is the field node at
                ' index 4 of the object options property on the free program object.
                Dim prog = DirectCast(platform, NeuronChipPlatform).GetFreeProgObject
                param = prog.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", NeuronChipPlatform.PlatformInformation.ObjectOptionsTypeIndex), False)
                param.Refresh(False)
                m_VVTMode.RawValue = param.RootFieldNode.Nodes(4).RawValue

                Save()

            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipVavFlowSensorResource_ReadConfigurationFromDevice_ReadFailed)
                Throw 'Propagate the error to the upper layer
            End Try
            ' Reached only when no exception escaped, because the catch rethrows.
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavFlowSensorResource_ReadConfigurationFromDevice_ReadSucceeded)
        End Sub

        ''' <summary>
        ''' Reads the nominal air flow (type index 57) and the k factor from the free program
        ''' object, then saves every property in the container, not only these two.
        ''' </summary>
        Public Sub ReadVAVUniqueParametersFromDevice(platform As Platform)
            Dim prog As ILonMarkObject = DirectCast(platform, NeuronChipPlatform).GetFreeProgObject
            Dim param As IConfigurationProperty = prog.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 57), False)
            param.Refresh(False)
            m_NominalAirFlow.RawValue = param.RawValue

            param = prog.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", NeuronChipPlatform.PlatformInformation.KFactorTypeIndex), False)
            param.Refresh(False)
            m_KFactor.RawValue = param.RawValue

            Save()
        End Sub

        ''' <summary>
        ''' Unlike ReadVAVUniqueParametersFromDevice, this turns off DRF raw-value validation while
        ''' assigning the device bytes, and it saves only the k factor property.
        ''' </summary>
        Public Sub ReadKfactorFromDevice(platform As Platform)
            Dim prog As ILonMarkObject = DirectCast(platform, NeuronChipPlatform).GetFreeProgObject
            Dim param As IConfigurationProperty = prog.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", NeuronChipPlatform.PlatformInformation.KFactorTypeIndex), False)
            param.Refresh(False)

            DrfManager.Options.RawValueValidationEnabled = False
            Try
                m_KFactor.RawValue = param.RawValue
            Finally
                ' Restored in Finally so that an exception from the assignment does not leave
                ' validation switched off.
                DrfManager.Options.RawValueValidationEnabled = True
            End Try

            m_KFactor.Save()
        End Sub

        ''' <summary>
        ''' Saves all thirteen properties at once through the container.
        ''' </summary>
        Public Overrides Sub Save()
            m_AllCps.Save()
        End Sub

        Public Overrides Sub Cancel()
            m_AllCps.Cancel()
        End Sub

        ''' <summary>
        ''' The base configuration path always sends the nominal air flow and k factor too.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(platform As Platform)
            ConfigureDevice(platform, True)
        End Sub

        ''' <summary>
        ''' Does nothing while the device is offline. Otherwise it writes the flow unit to file 16,
        ''' each send time to the property it is read from, optionally the nominal air flow and k
        ''' factor, and finally the VVT mode field, committing each property with Save(True) right
        ''' after setting its raw value.
        ''' </summary>
        Public Sub ConfigureDevice(platform As Platform, saveVAVUniqueParameters As Boolean)
            If platform.DeviceIsOnline Then
                LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavFlowSensorResource_ConfigureDevice_SendingConfig)
                Dim transfer As New FileTransfer
                Try
                    ' The whole flow-unit raw value is written, not just ConfigurationSize bytes.
                    transfer.Data = m_FlowUnit.RawValue
                    transfer.FileIndex = 16
                    transfer.StartPosition = ConfigurationOffset
                    DirectCast(platform.Device, LonDevice).WriteFtpFile(transfer)

                    Dim nv As INetworkVariable = DirectCast(DirectCast(platform, NeuronChipPlatform).Device, RootEntity).GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoDiffPressure")
                    Dim param As IConfigurationProperty = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False)
                    param.RawValue = m_DifferentialPressureMaxSendTime.RawValue
                    param.Save(True)
                    param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False)
                    param.RawValue = m_DifferentialPressureMinSendTime.RawValue
                    param.Save(True)
                    nv = DirectCast(DirectCast(platform, NeuronChipPlatform).Device, RootEntity).GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoAirFlow")
                    param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False)
                    param.RawValue = m_AirFlowMaxSendTime.RawValue
                    param.Save(True)
                    param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False)
                    param.RawValue = m_AirFlowMinSendTime.RawValue
                    param.Save(True)
                    nv = DirectCast(DirectCast(platform, NeuronChipPlatform).Device, RootEntity).GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoFlowSetpoint")
                    param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False)
                    param.RawValue = m_FlowSetPointMaxSendTime.RawValue
                    param.Save(True)
                    param = nv.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False)
                    param.RawValue = m_FlowSetPointMinSendTime.RawValue
                    param.Save(True)

                    If saveVAVUniqueParameters Then
                        ConfigureVAVUniqueParameters(platform)
                    End If

                    Dim prog = DirectCast(platform, NeuronChipPlatform).GetFreeProgObject
                    param = prog.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", NeuronChipPlatform.PlatformInformation.ObjectOptionsTypeIndex), False)
                    ' Only field 4 is replaced. Unlike the read path, the property is not
                    ' refreshed first, so its other fields carry whatever the property object
                    ' already holds.
                    param.RootFieldNode.Nodes(4).RawValue = m_VVTMode.RawValue
                    param.Save(True)

                    LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavFlowSensorResource_ConfigureDevice_SendSucceeded)
                Catch ex As Exception
                    ' Writes that completed before the failure are not undone.
                    LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipVavFlowSensorResource_ConfigureDevice_SendFailed)
                    Throw 'Propagate the error to the upper layer
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Offline, this returns without doing anything; online, it writes the nominal air flow and
        ''' k factor to the same type indexes that the read uses.
        ''' </summary>
        Public Sub ConfigureVAVUniqueParameters(platform As Platform)
            If platform.DeviceIsOnline Then
                'This part needs to be synchronized with the param order in function ReadVavUniqueParametersFromDevice
                'If there are any update here, they need to be done there as well.
                Dim prog As ILonMarkObject = DirectCast(platform, NeuronChipPlatform).GetFreeProgObject
                Dim param As IConfigurationProperty = prog.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 57), False)
                param.RawValue = m_NominalAirFlow.RawValue
                param.Save(True)

                param = prog.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", NeuronChipPlatform.PlatformInformation.KFactorTypeIndex), False)
                param.RawValue = m_KFactor.RawValue
                param.Save(True)
            End If
        End Sub

        ''' <summary>
        ''' Repeats the first write of ConfigureDevice on its own, so a flow-unit change can reach
        ''' the device without resending the other values.
        ''' </summary>
        Public Sub SendFlowUnit(platform As Platform)
            If platform.DeviceIsOnline Then
                LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavFlowSensorResource_SendFlowUnit_SendingConfig)
                Dim transfer As New FileTransfer
                Try
                    transfer.Data = m_FlowUnit.RawValue
                    transfer.FileIndex = 16
                    transfer.StartPosition = ConfigurationOffset
                    DirectCast(platform.Device, LonDevice).WriteFtpFile(transfer)
                Catch ex As Exception
                    LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipVavFlowSensorResource_SendFlowUnit_SendFailed)
                    Throw 'Propagate the error to the upper layer
                End Try
            End If
        End Sub

        Protected Overrides Sub OnMeasurementSystemChanged(newSystem As MeasurementSystem)
            ' A measurement system change always resets the flow format from the project,
            ' replacing any format chosen before, including the m3/h one.
            SetResourceFormat(True)
        End Sub
    End Class
End Namespace
