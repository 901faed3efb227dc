' Models one hardware input of a Neuron-chip device as a set of unbound configuration properties,
' plus a 16-point transfer table that pairs input points (InputValues) with final values
' (FinalValues). Reading from the device fetches this input's record from FTP file 3 and parses it
' into the properties. Writing goes the other way: GetBinarySettings first regenerates the table
' according to the signal interpretation, then packs a big-endian record into the same file slot.
' Persistence stores each property as a hex string under a short key. The deserialization
' constructor only keeps the SerializationInfo, and InternalSetupResource applies it once the
' property formats are set.
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Platforms
Imports System.Runtime.Serialization

Namespace Configuration.NeuronChip

    ''' <summary>
    ''' Holds the configuration of the input at position Index. Every state field is NonSerialized
    ''' because GetObjectData and the private constructor persist the data by key instead.
    ''' </summary>
    <Serializable()> _
     <System.ComponentModel.Description("Hardware Input")> _
     <IncludeInStatistics(True)> _
    <LegacyTypeSupported(ResourceType.HardwareInput)> _
    Public Class NeuronChipHardwareInput
        Inherits ConfigurableResource
        Implements ICommissionnable, IModifyValue, IValueHolder

        ''' <summary>
        ''' The transfer table has 16 points, but InitializeObjects and the reset loops use the
        ''' literal 15 as the last index instead of this constant, so both must change together.
        ''' </summary>
        Public Const TransTableSize As Integer = 16
        ''' <summary>
        ''' Byte length of one input's record in device file 3; the record for Index N starts at 114
        ''' * N, so Index 2 starts at byte 228.
        ''' </summary>
        Public Const InputConfigurationSize As Integer = 114
        Public Const NumberOfInputConfig As Integer = 16
        ''' <summary>
        ''' Byte width of the S24 min and max values, matching the 3-byte packing of those values in
        ''' GetBinarySettings.
        ''' </summary>
        Public Const ValueLength As Integer = 3
        ''' <summary>
        ''' Used in the mode bit field, where ModeLength * 8 - 1 evaluates to 7.
        ''' </summary>
        Public Const ModeLength As Integer = 1

        <NonSerialized()> _
        Private m_SignalType As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private WithEvents m_SignalInterpretation As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_ThermistorType As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_InputMin As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_InputMax As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_MinValue As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_MaxValue As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_Offset As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_UseFilter As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_IsPulsed As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_ReverseAction As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_InputValues As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_FinalValues As New UnboundConfigurationProperty
        <NonSerialized()> _
        Private m_Value As ScalarTreeNode
        <NonSerialized()> _
        Private m_Mode As BitFieldTreeNode

        ''' <summary>
        ''' The nine properties that are read and written as one block. The order in which
        ''' InitializeObjects adds them fixes their byte offsets in the device record. InputMin,
        ''' InputMax and the two table arrays are kept outside it and saved, cancelled and copied
        ''' separately.
        ''' </summary>
        <NonSerialized()> _
        Private m_AllCps As New UnboundDataEntityContainer
        ''' <summary>
        ''' Non-Nothing only between the deserialization constructor and InternalSetupResource, so
        ''' it also flags that a stored configuration is still waiting to be applied.
        ''' </summary>
        <NonSerialized()> _
        Private m_SerializedData As SerializationInfo
        <NonSerialized()> _
        Private m_Commissionned As Boolean
        ''' <summary>
        ''' True while deserialized raw values are being restored, so that the SignalInterpretation
        ''' change handler stays silent.
        ''' </summary>
        <NonSerialized()> _
        Private m_Loading As Boolean

        ReadOnly Property SignalType() As UnboundConfigurationProperty
            Get
                Return m_SignalType
            End Get
        End Property

        ReadOnly Property SignalInterpretation() As UnboundConfigurationProperty
            Get
                Return m_SignalInterpretation
            End Get
        End Property

        ReadOnly Property ThermistorType() As UnboundConfigurationProperty
            Get
                Return m_ThermistorType
            End Get
        End Property

        ReadOnly Property InputMin() As UnboundConfigurationProperty
            Get
                Return m_InputMin
            End Get
        End Property

        ReadOnly Property InputMax() As UnboundConfigurationProperty
            Get
                Return m_InputMax
            End Get
        End Property

        ReadOnly Property MinValue() As UnboundConfigurationProperty
            Get
                Return m_MinValue
            End Get
        End Property

        ReadOnly Property MaxValue() As UnboundConfigurationProperty
            Get
                Return m_MaxValue
            End Get
        End Property

        ReadOnly Property Offset() As UnboundConfigurationProperty
            Get
                Return m_Offset
            End Get
        End Property

        ReadOnly Property UseFilter() As UnboundConfigurationProperty
            Get
                Return m_UseFilter
            End Get
        End Property

        ReadOnly Property IsPulsed() As UnboundConfigurationProperty
            Get
                Return m_IsPulsed
            End Get
        End Property

        ReadOnly Property ReverseAction() As UnboundConfigurationProperty
            Get
                Return m_ReverseAction
            End Get
        End Property

        ReadOnly Property InputValues() As UnboundConfigurationProperty
            Get
                Return m_InputValues
            End Get
        End Property

        ReadOnly Property FinalValues() As UnboundConfigurationProperty
            Get
                Return m_FinalValues
            End Get
        End Property

        ''' <summary>
        ''' Node built in InitializeObjects as a signed 24-bit scalar; persisted under "VALUE" and
        ''' copied by CopyTo.
        ''' </summary>
        Property Value() As ScalarTreeNode Implements IModifyValue.Value
            Get
                Return m_Value
            End Get
            Set(ByVal value As ScalarTreeNode)
                m_Value = value
            End Set
        End Property

        ''' <summary>
        ''' Bit-field node built in InitializeObjects; persisted under "MODE" and passed to the
        ''' platform as a Boolean in CopyTo.
        ''' </summary>
        Property Mode() As BitFieldTreeNode Implements IModifyValue.Mode
            Get
                Return m_Mode
            End Get
            Set(ByVal value As BitFieldTreeNode)
                m_Mode = value
            End Set
        End Property

        Property Commissionned() As Boolean Implements ICommissionnable.Commissionned
            Get
                Return m_Commissionned
            End Get
            Set(ByVal value As Boolean)
                m_Commissionned = value
            End Set
        End Property

        ''' <summary>
        ''' Raised through OnValueChanged whenever NotifyValueChanged runs, for example on the
        ''' target resource of CopyTo.
        ''' </summary>
        Public Event ValueChanged As IValueHolder.ValueChangedEventHandler Implements IValueHolder.ValueChanged

        ''' <summary>
        ''' Builds the table elements and nodes right away; the property formats are set later, in
        ''' InternalSetupResource.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)

            InitializeObjects()
        End Sub

        ''' <summary>
        ''' Formats are not known yet at this point, so the stored values are only kept and are
        ''' decoded later by InternalSetupResource.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            Me.InitializeObjects()

            Me.m_SerializedData = info
        End Sub

        ''' <summary>
        ''' Creates the table elements and nodes and fills m_AllCps. Both constructors call it, so
        ''' each instance starts with 16 elements per table.
        ''' </summary>
        Private Sub InitializeObjects()
            Dim i As Integer = 0
            ' Runs for i = 0 to 15, giving 16 elements in each table, each created with its own
            ' position.
            While i <= 15
                m_InputValues.Elements.Add(New UnboundConfigurationPropertyElement(m_InputValues, i))
                m_FinalValues.Elements.Add(New UnboundConfigurationPropertyElement(m_FinalValues, i))
                i += 1
            End While

            Dim valueInfo As New UserNodeInfo
            valueInfo.SetSize(1)
            ' This structure node is the parent of the mode bit field only; the value node below
            ' is created with no parent.
            Dim structRoot As New StructureTreeNode(Nothing, valueInfo, 1)

            Dim modeInfo As New UserNodeInfo
            modeInfo.SetSize(1)
            m_Mode = New BitFieldTreeNode(structRoot, modeInfo, 0, 1, 1, 0, 0, False, ModeLength * 8 - 1, 1)

            Dim valueNodeInfo As New UserNodeInfo
            valueNodeInfo.SetSize(3)
            valueNodeInfo.SetType(NodeType.S24)
            ' Three-byte S24 node whose limits are the signed 24-bit range, -2^23 to 2^23 - 1.
            m_Value = New ScalarTreeNode(Nothing, valueNodeInfo, -8388608, 8388607, 1, -2, 0)

            ' Add order is the on-wire order that ReadConfigurationFromDevice walks and that
            ' GetBinarySettings reproduces; reordering these lines shifts every offset after the
            ' change.
            m_AllCps.DataEntities.Add(m_SignalType)
            m_AllCps.DataEntities.Add(m_SignalInterpretation)
            m_AllCps.DataEntities.Add(m_ThermistorType)
            m_AllCps.DataEntities.Add(m_MinValue)
            m_AllCps.DataEntities.Add(m_MaxValue)
            m_AllCps.DataEntities.Add(m_Offset)
            m_AllCps.DataEntities.Add(m_UseFilter)
            m_AllCps.DataEntities.Add(m_IsPulsed)
            m_AllCps.DataEntities.Add(m_ReverseAction)
        End Sub

        Protected Overrides Sub InternalSetupResource()
            ' Stays Nothing when there is no device platform and the platform's program ID list is
            ' empty; the two program-specific formats below then receive Nothing.
            Dim pidInfo As ProgramIdInfo = Nothing

            ' Without a device platform, the first program ID that the Neuron-chip platform knows
            ' is used, so the formats can still be resolved offline.
            If Me.DevicePlatform Is Nothing Then
                Dim pidList As List(Of String) = Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.GetPidList()

                If pidList.Count > 0 Then
                    pidInfo = New ProgramIdInfo(pidList(0))
                End If
            Else
                pidInfo = CType(DevicePlatform.Device, LonDevice).ProgramId
            End If

            ' Signal type and interpretation take their enumerations from program-specific type
            ' definitions; the other properties use fixed node types.
            m_SignalType.ChangeFormat(New TypeFormatInfo("UCPTinputSignalType", CType(-1, FileScope), pidInfo))
            m_SignalInterpretation.ChangeFormat(New TypeFormatInfo("UCPTinputSignalInterpretation", CType(-1, FileScope), pidInfo))
            m_ThermistorType.ChangeFormat(New TypeFormatInfo(NodeType.Enumeration))
            m_InputMin.ChangeFormat(New TypeFormatInfo(NodeType.Float))
            m_InputMax.ChangeFormat(New TypeFormatInfo(NodeType.Float))
            m_MinValue.ChangeFormat(New TypeFormatInfo(NodeType.S24))
            ' The S24 min and max are pinned to 3 bytes and the offset to 2, so their RawValue
            ' lengths, and therefore the parse offsets, are stable.
            m_MinValue.FixedLength = ValueLength
            m_MaxValue.ChangeFormat(New TypeFormatInfo(NodeType.S24))
            m_MaxValue.FixedLength = ValueLength
            m_Offset.ChangeFormat(New TypeFormatInfo(NodeType.SignedLong))
            m_Offset.FixedLength = 2
            m_UseFilter.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
            m_IsPulsed.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
            m_ReverseAction.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
            m_InputValues.ChangeFormat(New TypeFormatInfo(NodeType.Float))
            m_FinalValues.ChangeFormat(New TypeFormatInfo(NodeType.S24))

            ' Raw values are applied only after every format above is set, so each byte array
            ' lands on a property that already knows its type.
            If Not m_SerializedData Is Nothing Then
                m_Loading = True
                Me.m_SignalType.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("ST"))
                Me.m_SignalInterpretation.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("SI"))
                Me.m_ThermistorType.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("TT"))
                Me.m_InputMin.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("IMin"))
                Me.m_InputMax.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("IMax"))
                Me.m_MinValue.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MinV"))
                Me.m_MaxValue.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MaxV"))
                Me.m_Offset.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Of"))
                Me.m_UseFilter.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("UF"))
                Me.m_IsPulsed.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("IP"))
                Me.m_ReverseAction.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("RA"))
                Me.m_Value.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("VALUE"))
                Me.m_Mode.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MODE"))
                m_Commissionned = m_SerializedData.GetBoolean("COM")
                ' The two table arrays go through NeuronChipSerializer.Deserialize rather than a
                ' single hex-to-bytes conversion.
                NeuronChipSerializer.Deserialize(m_InputValues, m_SerializedData.GetString("IV"))
                NeuronChipSerializer.Deserialize(m_FinalValues, m_SerializedData.GetString("FV"))
                ' Cleared so that later setup calls do not re-apply the stored data over edits.
                m_SerializedData = Nothing
                m_Loading = False
                ' Commits without regenerating the table, so the loaded table stays exactly as
                ' stored.
                Save(False)
            End If
        End Sub

        ''' <summary>
        ''' Reads this input's 114-byte record from file 3 at offset 114 * Index and parses it. An
        ''' ArgumentOutOfRangeException sets the interpretation to 0, and the success message below
        ''' is still logged. Any other exception is logged and rethrown.
        ''' </summary>
        Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platforms.Platform)
            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareInput_ReadConfigurationFromDevice_ReadingInput)

            Try
                Dim fileTransfer As New FileTransfer
                fileTransfer.FileIndex = 3
                fileTransfer.StartPosition = InputConfigurationSize * Index
                fileTransfer.ReadBufferLength = InputConfigurationSize

                CType(platform.Device, LonDevice).ReadFtpFile(fileTransfer)
                ReadConfigurationFromDevice(fileTransfer.Data)
            Catch aoorException As ArgumentOutOfRangeException
                ' This problem can happen when the chip is a IzoIO and the hardware input doesn't exists 
                Me.m_SignalInterpretation.Value = 0
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipHardwareInput_ReadConfigurationFromDevice_ReadFailed)
                Throw
            End Try

            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareInput_ReadConfigurationFromDevice_ReadSucceeded)
        End Sub

        ''' <summary>
        ''' Walks the record with a running cursor in this order: the nine m_AllCps properties, one
        ''' byte holding the last used table index, sixteen 2-byte big-endian CAD values, and
        ''' sixteen 3-byte final values. It then sets InputMin and InputMax from the decoded table
        ''' and saves.
        ''' </summary>
        Public Overloads Sub ReadConfigurationFromDevice(ByVal configuration As Byte())
            ' Starts at 0 and serves as the byte cursor for the whole parse.
            Dim configHelper As Integer

            ' Read all unbound CP
            For Each cp As UnboundConfigurationProperty In m_AllCps.DataEntities
                ' Each property consumes as many bytes as its current RawValue holds, so the
                ' formats must already be set or every later offset shifts.
                Dim value(cp.RawValue.Length - 1) As Byte
                Array.Copy(configuration, configHelper, value, 0, cp.RawValue.Length)
                cp.RawValue = value
                configHelper += cp.RawValue.Length
            Next

            ' Last vcad value
            Dim lastCadIndex As Integer = CInt(BinaryConverter.ToInt64(configuration, configHelper, 1, Endianness.BigEndian))
            configHelper += 1

            ' Input min = lowest CP value
            Dim minCadValue As UInteger = BinaryConverter.ToUInt16(configuration, configHelper + 30, Endianness.BigEndian)
            Dim minInputValue As UInteger = CUInt(Me.GetInputFromCadValue(0, minCadValue))

            For Each inputCE As UnboundConfigurationPropertyElement In m_InputValues.Elements
                ' never load scaled values here
                Dim currentCadValue As UInteger = BinaryConverter.ToUInt16(configuration, configHelper, Endianness.BigEndian)

                ' For interpretation 4, each stored CAD value is the midpoint of two consecutive
                ' inputs, so entries are rebuilt in a chain. For temperature, inputs 20 and 30
                ' were stored as the midpoint 25, so CAD 1600; reading back gives 1600 / 64 = 25,
                ' then 25 * 2 - 20 = 30.
                If CType(m_SignalInterpretation, ConfigurationProperty).RawValue(0) = 4 Then
                    ' setpoint offset
                    inputCE.Value = minInputValue

                    ' Last CE doesn't apply on next (but used for min and max (1 and last CE)
                    If Not inputCE Is m_InputValues.Elements(m_InputValues.Elements.Count - 1) Then
                        minInputValue = CUInt(Me.GetInputFromCadValue(minInputValue, currentCadValue))
                    End If
                Else
                    ' Other interpretations decode each entry on its own; for the 10-ohm resistor
                    ' type, CAD 500 becomes 5000.
                    inputCE.Value = Me.GetInputFromCadValue(0, currentCadValue)
                End If

                ' Each CAD entry is 2 bytes, so sixteen entries move the cursor 32 bytes.
                configHelper += 2
            Next

            ' Three bytes per final value, matching the S24 format of the final-value elements.
            Dim finalValue(2) As Byte

            For Each finalCE As UnboundConfigurationPropertyElement In m_FinalValues.Elements
                Array.Copy(configuration, configHelper, finalValue, 0, finalValue.Length)
                finalCE.RawValue = finalValue
                configHelper += finalValue.Length
            Next

            ' Input Min and Max could have been affected by Transtable decompression
            m_InputMin.Value = Me.InputValues.Elements(0).Value
            ' lastCadIndex comes from the record byte rather than from scanning the table, so it
            ' trusts what the device stored.
            m_InputMax.Value = Me.InputValues.Elements(lastCadIndex).Value

            ' The public Save regenerates the table from the signal interpretation, so for linear
            ' or multipoint inputs the parsed entries are rebuilt from InputMin, InputMax,
            ' MinValue and MaxValue.
            Save()
        End Sub

        ''' <summary>
        ''' Produces the record that InternalConfigureDevice writes, in the same field order that
        ''' ReadConfigurationFromDevice parses. After the final values come one selector byte, two
        ''' diagnostic bytes and four 4-byte constant blocks, each chosen by signal type and
        ''' thermistor type.
        ''' </summary>
        Public Function GetBinarySettings(ByVal platform As Platform) As Byte()
            Dim buffer As New List(Of Byte)

            ' Must run first because it can rewrite the table and MinValue/MaxValue, and
            ' everything packed below reads them.
            ConfigureTranstableFromSignalInterpretation(platform)

            ' Signal type
            buffer.AddRange(m_SignalType.RawValue)

            ' Signal interpretation
            buffer.AddRange(m_SignalInterpretation.RawValue)

            ' Thermistor type
            buffer.AddRange(m_ThermistorType.RawValue)

            ' 3/5V min
            buffer.AddRange(BinaryConverter.GetBytes(CLng(CType(m_MinValue.RootFieldNode, ScalarTreeNode).BaseValue * 100), 3, Endianness.BigEndian))

            ' 3/5v max
            buffer.AddRange(BinaryConverter.GetBytes(CLng(CType(m_MaxValue.RootFieldNode, ScalarTreeNode).BaseValue * 100), 3, Endianness.BigEndian))

            ' offset
            buffer.AddRange(m_Offset.RawValue)

            ' use filter
            buffer.AddRange(m_UseFilter.RawValue)

            ' is pulsed
            buffer.AddRange(m_IsPulsed.RawValue)

            ' reverse action
            buffer.AddRange(m_ReverseAction.RawValue)

            ' last cad value index
            buffer.AddRange(BinaryConverter.GetBytes(GetLastCadValueIndex(), 1, Endianness.BigEndian))

            ' vcad values (calculate if linear)
            If m_SignalInterpretation.RawValue(0) = 4 Then
                ' If setpoint offset
                For i As Integer = 0 To m_InputValues.Elements.Count - 2
                    ' Entries 0 to 14 are each written as the CAD of the midpoint between entry i
                    ' and entry i + 1, giving 15 values. The line after the loop fills the 16th
                    ' slot, which ReadConfigurationFromDevice reads at offset +30.
                    buffer.AddRange(BinaryConverter.GetBytes(GetCadValueFromInput(CInt(m_InputValues.Elements(i).Value), CInt(m_InputValues.Elements(i + 1).Value)), 2, Endianness.BigEndian))
                Next

                ' Add the last cad value as it was not calculated (has the input min value)
                buffer.AddRange(BinaryConverter.GetBytes(GetCadValueFromInput(0, CInt(m_InputValues.Elements(0).Value)), 2, Endianness.BigEndian))
            Else
                ' Not a setpoint offset
                For i As Integer = 0 To m_InputValues.Elements.Count - 1
                    ' Writes all 16 entries as direct CAD conversions, with no midpoint.
                    buffer.AddRange(BinaryConverter.GetBytes(GetCadValueFromInput(0, CInt(m_InputValues.Elements(i).Value)), 2, Endianness.BigEndian))
                Next
            End If

            ' final values
            For Each fc As UnboundConfigurationPropertyElement In m_FinalValues.Elements
                ' Final values are copied as their raw 3-byte S24 form, unlike MinValue/MaxValue,
                ' which are rescaled by 100 above.
                buffer.AddRange(fc.RawValue)
            Next

            ' Calculate thermistor type identifier
            Dim thermType As New Integer

            ' The thermistor type matters only when the interpretation is 5; otherwise thermType
            ' is 0 and every later choice takes its default branch.
            If m_SignalInterpretation.RawValue(0) = 5 Then
                'thermistor
                thermType = CInt(m_ThermistorType.Value)
            Else
                thermType = 0
            End If

            ' Signal type 1 is tested first, so for that type the thermistor type never affects
            ' the selector byte.
            If m_SignalType.RawValue(0) = 1 Then
                ' 3/5v
                buffer.AddRange(New Byte() {&H7})
            ElseIf thermType = 3 Then
                ' thermistor 945
                buffer.AddRange(New Byte() {&H0})
            ElseIf thermType = 2 Or thermType = 4 Then
                ' Thermistor 772,313,317
                buffer.AddRange(New Byte() {&H4})
            Else
                ' Covers every remaining case, including thermType 0 and thermistor types outside
                ' 2 to 4.
                buffer.AddRange(New Byte() {&H6})
            End If

            ' diag
            If m_SignalInterpretation.RawValue(0) = 5 Then
                'Diagnosis table
                If thermType = 2 Or thermType = 4 Then
                    'Thermistor 772,313,317
                    buffer.AddRange(New Byte() {&HAF})
                Else
                    'Thermistor 945
                    buffer.AddRange(New Byte() {&HF8})
                End If

                ' The second diagnostic byte depends only on whether thermType is at least 2.
                If thermType >= 2 Then
                    ' Thermistor
                    buffer.AddRange(New Byte() {&H41})
                Else
                    '3/5v
                    buffer.AddRange(New Byte() {&H4})
                End If
            Else
                ' New Byte(1) yields two zero bytes, so the record has the same length whether or
                ' not the diagnostic branch runs.
                buffer.AddRange(New Byte(1) {})
            End If

            'thermistor constants
            If thermType = 2 Then
                'RC=628,Rp=312.5k,B=24772(772)
                buffer.AddRange(New Byte() {&H0, &H0, &H70, &H4F})
                buffer.AddRange(New Byte() {&H0, &H0, &H79, &H46})
                buffer.AddRange(New Byte() {&H0, &H0, &H0, &H6})
                buffer.AddRange(New Byte() {&H0, &H0, &H60, &H34})
            ElseIf thermType = 3 Then
                'RC=2000, Rp=1M, B=33490(313)
                buffer.AddRange(New Byte() {&H0, &H0, &H5D, &HDD})
                buffer.AddRange(New Byte() {&H0, &H0, &HA1, &HFC})
                buffer.AddRange(New Byte() {&H0, &H0, &H0, &H15})
                buffer.AddRange(New Byte() {&H0, &H0, &H60, &H47})
            ElseIf thermType = 4 Then
                'RC=2000, Rp=1M, B=3460
                buffer.AddRange(New Byte() {&HFF, &HFF, &HA4, &HB6})
                buffer.AddRange(New Byte() {&HFF, &HFF, &HAE, &H74})
                buffer.AddRange(New Byte() {&H0, &H0, &H0, &H8})
                buffer.AddRange(New Byte() {&H0, &H0, &H59, &H5C})
            Else
                ' empty constants
                buffer.AddRange(New Byte() {&H0, &H0, &H0, &H0})
                buffer.AddRange(New Byte() {&H0, &H0, &H0, &H0})
                buffer.AddRange(New Byte() {&H0, &H0, &H0, &H0})
                buffer.AddRange(New Byte() {&H0, &H0, &H0, &H0})
            End If

            ' Each constants branch appends four 4-byte blocks, so the total length does not
            ' depend on the thermistor type.
            Return buffer.ToArray()
        End Function

        ''' <summary>
        ''' Sets each table element's custom limits from the signal type, then regenerates or
        ''' re-derives the table according to the signal interpretation. An unlisted signal type
        ''' leaves both limits at 0.
        ''' </summary>
        Private Sub ConfigureTranstableFromSignalInterpretation(ByVal platform As Platform)
            Dim minCadValue As Integer
            Dim maxCadValue As Integer

            ' Set the signal max value according to the input type
            Select Case m_SignalType.RawValue(0)
                Case 0
                    'resistor 10 ohm
                    minCadValue = 0
                    ' An input of 650000 maps through the divide-by-10 CAD conversion to 65000.
                    maxCadValue = 65000 * 10
                Case 1
                    'Temperature
                    minCadValue = 0
                    maxCadValue = 1000
                Case 2
                    'Relative humidity
                    minCadValue = 0
                    ' Temperature 1000 * 64 and humidity 2000 * 32 both give CAD 64000, so the
                    ' three types share a similar CAD ceiling.
                    maxCadValue = 2000
            End Select

            ' Set the maximum range for input values
            For i As Integer = 0 To 15
                CType(CType(m_InputValues.Elements(i), ILonDataObject).RootFieldNode, ScalarTreeNode).CustomLimits.Minimum = minCadValue
                CType(CType(m_InputValues.Elements(i), ILonDataObject).RootFieldNode, ScalarTreeNode).CustomLimits.Maximum = maxCadValue
            Next

            ' 1 builds a linear table; 2 and 4 derive MinValue/MaxValue from the table, and 2 also
            ' validates it; 3 and 5 leave the table untouched; 6 builds a four-point table; other
            ' values do nothing.
            Select Case CType(Me.m_SignalInterpretation, ConfigurationProperty).RawValue(0)
                Case 1
                    'Linear sgnal interpretation
                    Me.GenerateLinearTranstable(platform)
                Case 2
                    ' 2, 3 or 5 v
                    'Set max and set min will be enough for the setMinValue() to work
                    Me.m_MaxValue.ChangeFormat(New TypeFormatInfo(NodeType.S24))
                    ' The minimum is taken over all 16 final values, so trailing zero entries take
                    ' part in it.
                    Me.m_MinValue.Value = Me.GetMinimumTranstableFinalValue()

                    Me.m_MaxValue.ChangeFormat(New TypeFormatInfo(NodeType.S24))
                    Me.m_MaxValue.Value = Me.GetMaximumTranstableFinalValue()
                    ' Validates the value
                    Me.ValidateTranstable()
                Case 4
                    ' Setpoint and Offset
                    ' Set the max and set the min
                    Me.m_MaxValue.ChangeFormat(New TypeFormatInfo(NodeType.S24))
                    Me.m_MinValue.Value = Me.GetMinimumTranstableFinalValue()

                    Me.m_MaxValue.ChangeFormat(New TypeFormatInfo(NodeType.S24))
                    Me.m_MaxValue.Value = Me.GetMaximumTranstableFinalValue()
                Case 3, 5
                    'Thermistor and RH
                Case 6
                    'Multi point 1-2.7v
                    Me.GenerateSetpointOffsetTranstable()

            End Select
        End Sub

        ''' <summary>
        ''' Converts an input in engineering units to a CAD count by signal type; an unlisted type
        ''' gives 0. For interpretation 4, it uses the rounded midpoint of the previous and current
        ''' inputs. CInt rounds halves to even, so inputs 20 and 25 give 22, which is 1408 for
        ''' temperature.
        ''' </summary>
        Private Function GetCadValueFromInput(ByVal previousInput As Integer, ByVal currentInput As Integer) As Integer
            Dim cadValue As Integer
            Dim currentInputValue As Integer = currentInput

            If CType(m_SignalInterpretation, ConfigurationProperty).RawValue(0) = 4 Then
                'Cal Only the setpoint offset
                currentInputValue = CInt((currentInput + previousInput) / 2)
            End If

            Select Case CType(m_SignalType, ConfigurationProperty).RawValue(0)
                Case 0
                    'resistor 10 ohm
                    cadValue = CInt(currentInputValue / 10)
                Case 1
                    'Temperature
                    cadValue = 64 * currentInputValue
                Case 2
                    'Relative humidity
                    cadValue = CInt(32 * currentInputValue)
                Case Else
                    cadValue = 0
            End Select

            Return cadValue
        End Function

        ''' <summary>
        ''' Inverse of GetCadValueFromInput. It multiplies or divides by the same factor per signal
        ''' type, and for interpretation 4 it undoes the midpoint as 2 * decoded - previous.
        ''' </summary>
        Private Function GetInputFromCadValue(ByVal previousInputValue As UInteger, ByVal currentCadValue As UInteger) As Double
            Dim currentInputValue As Double
            Dim inputValue As Double

            Select Case CType(m_SignalType, ConfigurationProperty).RawValue(0)
                Case 0
                    'Resistor 10 ohm
                    currentInputValue = currentCadValue * 10
                Case 1
                    'Temperature
                    currentInputValue = currentCadValue / 64
                Case 2
                    'Relative humidity
                    currentInputValue = currentCadValue / 32
                Case Else
                    currentInputValue = 0
            End Select

            If CType(Me.m_SignalInterpretation, ConfigurationProperty).RawValue(0) = 4 Then
                ' Cal only the setpoint offset
                inputValue = currentInputValue * 2 - previousInputValue
            Else
                inputValue = currentInputValue
            End If

            Return inputValue
        End Function

        ''' <summary>
        ''' Scans from the end for the last non-zero input, so zeros in the middle do not matter. If
        ''' entries 0 to 3 are set, it returns 3; an all-zero table gives 0.
        ''' </summary>
        Private Function GetLastCadValueIndex() As Integer
            For i As Integer = Me.m_InputValues.Elements.Count - 1 To 0 Step -1
                If Me.m_InputValues.Elements(i).Value <> 0 Then
                    Return i
                End If
            Next

            Return 0
        End Function

        ''' <summary>
        ''' Builds an evenly spaced table from InputMin/InputMax to MinValue/MaxValue. It sizes the
        ''' table by device firmware and zeroes the unused entries.
        ''' </summary>
        Private Sub GenerateLinearTranstable(ByVal platform As Platform)
            ' These CAD bounds are used only by the older-firmware sizing formula below.
            Dim minCadValue As Integer = Me.GetCadValueFromInput(0, CInt(Me.m_InputMin.Value))
            Dim maxCadValue As Integer = Me.GetCadValueFromInput(0, CInt(Me.m_InputMax.Value))
            Dim transtableSize As Integer

            Dim orgMinValue As Double = CDbl(Me.m_MinValue.Value)
            Dim orgMaxValue As Double = CDbl(Me.m_MaxValue.Value)

            ' Offline, or from firmware 3.20 on, two points suffice unless the final span exceeds
            ' 83886.07. That is 8388607 / 100, the largest value the ×100, 3-byte packing holds.
            If Not platform.DeviceIsOnline OrElse platform.DeviceVersion >= New Version("3.20") Then
                'New version
                If Math.Abs(orgMaxValue - orgMinValue) > 83886.07 Then
                    transtableSize = 3
                Else
                    transtableSize = 2
                End If
            Else
                ' Calculate transtable size

                transtableSize = CInt(Math.Ceiling(Math.Abs(((orgMaxValue * 100) - (orgMinValue * 100)) * (maxCadValue - minCadValue) / (Integer.MaxValue + 1D))) + 1)

                If transtableSize < 2 Then
                    transtableSize = 2
                End If

                If transtableSize > 16 Then
                    Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipHardwareInput_GenerateLinearTranstable_InvalidRange)
                End If
            End If

            ' Build the transtable
            If transtableSize > 0 Then
                ' cadstep is rounded by CInt, so intermediate input points can drift. With
                ' InputMin 0, InputMax 100 and size 3, the inputs are 0, 50 and 100.
                Dim cadstep As Integer = CInt((Me.m_InputMax.Value - Me.m_InputMin.Value) / (transtableSize - 1))
                Dim cadValue As Integer = CInt(Me.m_InputMin.Value)
                Dim valueStep As Double = (orgMaxValue - orgMinValue) / (transtableSize - 1)
                Dim finalValue As Double = orgMinValue

                For i As Integer = 0 To transtableSize - 2
                    Me.m_InputValues.Elements(i).Value = cadValue
                    cadValue += cadstep

                    Me.m_FinalValues.Elements(i).Value = finalValue
                    finalValue += valueStep
                Next

                ' Set the final rawValue
                Me.m_InputValues.Elements(transtableSize - 1).Value = Me.m_InputMax.Value

                Me.m_FinalValues.Elements(transtableSize - 1).Value = orgMaxValue
            Else
                ' Hysteresis, so only the first Value is used
                transtableSize = -1
            End If

            ' Reset the values afterwards
            For i As Integer = transtableSize To 15
                Me.m_InputValues.Elements(i).Value = 0
                Me.m_FinalValues.Elements(i).Value = 0
            Next

            Me.m_InputValues.Save()
            Me.m_FinalValues.Save()
        End Sub

        ''' <summary>
        ''' Walks entries from 1 until the first one whose input and final value are both 0. Inputs
        ''' must strictly increase, and each segment must pass the same ×100 span-product test used
        ''' for sizing, otherwise InvalidConfigurationException is thrown.
        ''' </summary>
        Private Sub ValidateTranstable()
            ' Check if the 16 last transtable Values are set to 0
            Dim previousInputValue As Double = CDbl(Me.m_InputValues.Elements(0).Value)

            For i As Integer = 1 To 15
                If Me.m_InputValues.Elements(i).Value = 0 AndAlso Me.m_FinalValues.Elements(i).Value = 0 Then
                    Exit For
                End If

                If Me.m_InputValues.Elements(i).Value <= previousInputValue Then
                    Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipHardwareInput_ValidateTranstable_InvalidValuesOrder)
                End If

                ' Check if transtable values will be applied
                Dim previousCad As Integer = GetCadValueFromInput(0, CInt(Me.m_InputValues.Elements(i - 1).Value))
                Dim currentCad As Integer = GetCadValueFromInput(0, CInt(Me.m_InputValues.Elements(i).Value))
                Dim previousValue As Object = Me.m_FinalValues.Elements(i - 1).Value
                Dim currentValue As Object = Me.m_FinalValues.Elements(i).Value

                ' The segment is rejected when the ceiling exceeds 1. Finals 0 to 100 across CAD 0
                ' to 6400 give about 0.03, which rounds up to 1 and passes.
                If CInt(Math.Ceiling(Math.Abs(((currentValue * 100) - (previousValue * 100)) * (currentCad - previousCad) / (Integer.MaxValue + 1D)))) > 1 Then
                    Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipHardwareInput_ValidateTranstable_ValueNotApplied)
                End If

                previousInputValue = CDbl(Me.m_InputValues.Elements(i).Value)
            Next
        End Sub

        Private Sub GenerateSetpointOffsetTranstable()
            ' The sign keeps the 45% and 55% points between the two ends even when InputMax is
            ' below InputMin.
            Dim deltaValueMax As Double = CDbl(Math.Abs(Me.m_InputMax.Value - Me.m_InputMin.Value))
            Dim sign As Integer = CInt(Math.Sign(Me.m_InputMax.Value - Me.m_InputMin.Value))

            ' Four points: InputMin maps to MinValue, the 45% and 55% points map to 0, and
            ' InputMax maps to MaxValue. With inputs 1 and 2.7, the middle points are 1.765 and
            ' 1.935.
            Me.m_InputValues.Elements(0).Value = Me.InputMin.Value ' 1 -> Less than cad min
            Me.m_FinalValues.Elements(0).Value = Me.m_MinValue.Value
            Me.m_InputValues.Elements(1).Value = Me.InputMin.Value + 0.45 * deltaValueMax * sign ' 5 -> between setpoint and off setv 
            Me.m_InputValues.Elements(2).Value = Me.InputMin.Value + 0.55 * deltaValueMax * sign
            Me.m_FinalValues.Elements(1).Value = 0
            Me.m_FinalValues.Elements(2).Value = 0

            Me.m_InputValues.Elements(3).Value = Me.InputMax.Value ' 3 -> greater or equals to cad max
            Me.m_FinalValues.Elements(3).Value = Me.MaxValue.Value
            For i As Integer = 4 To 15 ' reset of transtable
                Me.m_InputValues.Elements(i).Value = 0
                Me.m_FinalValues.Elements(i).Value = 0
            Next
            Me.m_InputValues.Save()
            Me.m_FinalValues.Save()

        End Sub

        ''' <summary>
        ''' Starts from Double.MaxValue and scans all 16 final values, so any stored value replaces
        ''' the start.
        ''' </summary>
        Private Function GetMinimumTranstableFinalValue() As Double
            Dim minValue As Double = Double.MaxValue

            For Each finalCE As UnboundConfigurationPropertyElement In m_FinalValues.Elements
                If finalCE.Value < minValue Then
                    minValue = CDbl(finalCE.Value)
                End If
            Next

            Return minValue
        End Function

        Private Function GetMaximumTranstableFinalValue() As Double
            ' The running maximum starts at 0, the same value every unused entry holds.
            Dim maxValue As Double

            For Each finalCE As UnboundConfigurationPropertyElement In m_FinalValues.Elements
                If finalCE.Value > maxValue Then
                    maxValue = CDbl(finalCE.Value)
                End If
            Next

            Return maxValue
        End Function

        ''' <summary>
        ''' These keys must match those read in InternalSetupResource; renaming one makes previously
        ''' saved data unreadable.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            info.AddValue("ST", NeuronChipSerializer.ConvertByteArrayToHexString(m_SignalType.RawValue))
            info.AddValue("SI", NeuronChipSerializer.ConvertByteArrayToHexString(m_SignalInterpretation.RawValue))
            info.AddValue("TT", NeuronChipSerializer.ConvertByteArrayToHexString(m_ThermistorType.RawValue))
            info.AddValue("IMin", NeuronChipSerializer.ConvertByteArrayToHexString(m_InputMin.RawValue))
            info.AddValue("IMax", NeuronChipSerializer.ConvertByteArrayToHexString(m_InputMax.RawValue))
            info.AddValue("MinV", NeuronChipSerializer.ConvertByteArrayToHexString(m_MinValue.RawValue))
            info.AddValue("MaxV", NeuronChipSerializer.ConvertByteArrayToHexString(m_MaxValue.RawValue))
            info.AddValue("Of", NeuronChipSerializer.ConvertByteArrayToHexString(m_Offset.RawValue))
            info.AddValue("UF", NeuronChipSerializer.ConvertByteArrayToHexString(m_UseFilter.RawValue))
            info.AddValue("IP", NeuronChipSerializer.ConvertByteArrayToHexString(m_IsPulsed.RawValue))
            info.AddValue("RA", NeuronChipSerializer.ConvertByteArrayToHexString(m_ReverseAction.RawValue))
            info.AddValue("VALUE", NeuronChipSerializer.ConvertByteArrayToHexString(m_Value.RawValue))
            info.AddValue("MODE", NeuronChipSerializer.ConvertByteArrayToHexString(m_Mode.RawValue))
            info.AddValue("COM", m_Commissionned)
            info.AddValue("IV", NeuronChipSerializer.Serialize(m_InputValues))
            info.AddValue("FV", NeuronChipSerializer.Serialize(m_FinalValues))
        End Sub

        ''' <summary>
        ''' Only the min, max and offset properties carry units, so only they are converted.
        ''' </summary>
        Public Sub ChangeMeasurementSystem(ByVal newSystem As Braretix.Network.Data.MeasurementSystem)
            Me.m_MinValue.ChangeMeasurementSystem(newSystem)
            Me.m_MaxValue.ChangeMeasurementSystem(newSystem)
            Me.m_Offset.ChangeMeasurementSystem(newSystem)
        End Sub

        Public Overrides Sub Save()
            ' The public Save always regenerates the table before committing.
            Me.Save(True)
        End Sub

        'ProcessMeasurementSystemValueChanged in generatranstable instead
        Private Overloads Sub Save(ByVal generateTranstable As Boolean)
            ' Params To generate or not transtable
            If generateTranstable Then
                ' False only when committing freshly deserialized data, so the stored table is not
                ' rebuilt.
                ConfigureTranstableFromSignalInterpretation(DevicePlatform)
            End If

            ' Commits the nine block properties, then the four that live outside the container.
            m_AllCps.Save()
            m_InputMin.Save()
            m_InputMax.Save()
            m_InputValues.Save()
            m_FinalValues.Save()
        End Sub

        Public Overrides Sub Cancel()
            ' Rolls back the same set of objects that Save commits, without any table
            ' regeneration.
            Me.m_AllCps.Cancel()
            Me.m_InputMin.Cancel()
            Me.m_InputMax.Cancel()
            Me.m_InputValues.Cancel()
            Me.m_FinalValues.Cancel()
        End Sub

        ''' <summary>
        ''' Writes only when the device is online. The steps run in order: write the record, record
        ''' the resource version, then ask the matching LonMark object to refresh. A missing object
        ''' throws after the file has already been written.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)

            ' Do not send to dummy
            If platform.DeviceIsOnline Then
                NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareInput_ConfigureDevice_SendingInput)
                Dim transfer As New FileTransfer

                Try
                    transfer.Data = Me.GetBinarySettings(platform)
                    transfer.FileIndex = 3
                    ' The start position uses the generated record's length, so it matches the
                    ' read offset only when that length equals InputConfigurationSize.
                    transfer.StartPosition = transfer.DataLength * Index

                    CType(platform.Device, LonDevice).WriteFtpFile(transfer)

                    ResourceVersionManager.SetResourceVersion(Me, platform)

                    ' Requesting for hainX to update the isOffline/isNotCommissionned
                    ' &  closed loop mode for analog  / digital input are based.
                    Dim hainObject As ILonMarkObject = (CType(platform.Device, LonDevice)).LonMarkObjects("HwInput" & (Index + 1).ToString())

                    If (hainObject Is Nothing) Then
                        Throw New InvalidOperationException("The hardware input " & (Index + 1).ToString() & " doesn't exist.")
                    End If

                    hainObject.SendRequest(ObjectRequest.ValueOnly)
                    NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareInput_ConfigureDevice_SendSucceeded)
                Catch ex As Exception
                    NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipHardwareInput_ConfigureDevice_SendFailed)
                    Throw
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Copies the configuration, table, value and mode into another input of this type and
        ''' saves the target's nodes. It then tells the target's platform the new value and mode and
        ''' raises the target's value notifications; other resource types are ignored.
        ''' </summary>
        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
            If TypeOf resource Is NeuronChipHardwareInput Then
                Dim hainResource As NeuronChipHardwareInput = CType(resource, NeuronChipHardwareInput)

                Me.m_AllCps.CopyTo(hainResource.m_AllCps)

                CType(m_InputMin, ILonDataObject).CopyTo(CType(hainResource.m_InputMin, ILonDataObject))
                CType(m_InputMax, ILonDataObject).CopyTo(CType(hainResource.m_InputMax, ILonDataObject))
                CType(m_InputValues, ILonDataObject).CopyTo(CType(hainResource.m_InputValues, ILonDataObject))
                CType(m_FinalValues, ILonDataObject).CopyTo(CType(hainResource.m_FinalValues, ILonDataObject))

                hainResource.m_Mode.Value = Me.m_Mode.Value
                hainResource.m_Value.Value = Me.m_Value.Value
                hainResource.m_Mode.Save()
                hainResource.m_Value.Save()

                CType(hainResource.DevicePlatform, Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ModifyResourceMode(GetType(NeuronChipHardwareInput), hainResource.Index, CDbl(hainResource.m_Value.Value), CBool(hainResource.m_Mode.Value))
                hainResource.NotifyValueChanged()
            End If
        End Sub

        ''' <summary>
        ''' Raises PropertyChanged with the current value as both the old and the new value; it is
        ''' suppressed while deserialized data is being applied.
        ''' </summary>
        Private Sub m_SignalInterpretation_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SignalInterpretation.ValueChanged
            If Not m_Loading Then
                OnPropertyChanged(New PropertyChangedEventArgs(Me, "SignalInterpretation", CType(SignalInterpretation, ConfigurationProperty).Value, CType(SignalInterpretation, ConfigurationProperty).Value))
            End If
        End Sub

        ''' <summary>
        ''' Raises ValueChanged first, then a PropertyChanged for "Value".
        ''' </summary>
        Private Sub NotifyValueChanged() Implements IValueHolder.NotifyValueChanged
            OnValueChanged(EventArgs.Empty)

            OnPropertyChanged(New PropertyChangedEventArgs(Me, "Value"))
        End Sub

        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Looks up the enumeration member whose position equals the signal interpretation's
        ''' numeric value and returns its friendly name.
        ''' </summary>
        Public Function GetSignalTypeDescription() As String
            Dim enumField As EnumTreeNode = CType(m_SignalInterpretation.RootFieldNode, EnumTreeNode)

            Return enumField.Enumeration.Members(CInt(enumField.NumericValue)).FriendlyMemberName
        End Function
    End Class
End Namespace
