' Holds the eight settings of one PID loop on a Neuron chip device, each kept as an
' UnboundConfigurationProperty and registered in the shared container m_AllCps. The order in which
' they are registered is the byte layout of the PID record. Both constructors build that
' container, and InternalSetupResource then sets each value's format and fills the values from
' stored serialization data or from defaults. Device traffic goes through FTP file 10: a read
' splits one record into the properties in container order, and a write joins their raw bytes in
' the same order. Save, Cancel, CopyTo and ChangeMeasurementSystem act on all eight properties at
' once through the container.
Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Gpl.Model.Platforms


Namespace Configuration.NeuronChip
    <Serializable> _
    <Description("Pid")> _
    <IncludeInStatistics(True)> _
    <LegacyTypeSupported(ResourceType.Pid)> _
    Public Class NeuronChipPid
        Inherits ConfigurableResource
        ''' <summary>
        ''' Length in bytes of one PID record in device file 10, and the step between records, so
        ''' the record for Index n starts at byte 15 * n. The device read uses this constant as its
        ''' offset and length, while the device write uses the length of the bytes it actually
        ''' sends. The two paths address the same record only while the eight raw values add up to
        ''' 15 bytes.
        ''' </summary>
        Public Const PidConfigurationSize As Integer = 15

#Region "Property definitions"
        ''' <summary>
        ''' Each property hands out the live field rather than a copy, so edits made through it are
        ''' committed or reverted by this resource's Save and Cancel.
        ''' </summary>
        Public ReadOnly Property ProportionalBand() As UnboundConfigurationProperty
            Get
                Return m_ProportionalBand
            End Get
        End Property

        Public ReadOnly Property IntegralGain() As UnboundConfigurationProperty
            Get
                Return m_IntegralGain
            End Get
        End Property

        Public ReadOnly Property IntegralTime() As UnboundConfigurationProperty
            Get
                Return m_IntegralTime
            End Get
        End Property

        Public ReadOnly Property DerivativeGain() As UnboundConfigurationProperty
            Get
                Return m_DerivativeGain
            End Get
        End Property

        Public ReadOnly Property DerivativeTime() As UnboundConfigurationProperty
            Get
                Return m_DerivativeTime
            End Get
        End Property

        Public ReadOnly Property DeadBand() As UnboundConfigurationProperty
            Get
                Return m_DeadBand
            End Get
        End Property

        Public ReadOnly Property Bias() As UnboundConfigurationProperty
            Get
                Return m_Bias
            End Get
        End Property

        Public ReadOnly Property Reversed() As UnboundConfigurationProperty
            Get
                Return m_Reversed
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Index selects which record of file 10 this PID reads and writes.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
            InitializeObjects()
        End Sub


        ''' <summary>
        ''' Registration order sets the byte order used when a device record is split in
        ''' ReadConfigurationFromDevice(Byte()) and by ChangeMeasurementSystem. GetBinarySettings
        ''' must list the fields in this same order, or bytes land in the wrong setting. Both
        ''' constructors call this because the fields and the container are not serialized and are
        ''' created fresh in each constructor.
        ''' </summary>
        Private Sub InitializeObjects()
            m_AllCps.DataEntities.Add(m_ProportionalBand)
            m_AllCps.DataEntities.Add(m_IntegralGain)
            m_AllCps.DataEntities.Add(m_IntegralTime)
            m_AllCps.DataEntities.Add(m_DerivativeGain)
            m_AllCps.DataEntities.Add(m_DerivativeTime)
            m_AllCps.DataEntities.Add(m_DeadBand)
            m_AllCps.DataEntities.Add(m_Bias)
            m_AllCps.DataEntities.Add(m_Reversed)
        End Sub

        ''' <summary>
        ''' Formats are applied on every setup, before any value is loaded from stored data or
        ''' defaults.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            m_ProportionalBand.ChangeFormat(New TypeFormatInfo(Drf.NodeType.UnsignedLong))
            m_IntegralGain.ChangeFormat(New TypeFormatInfo(Drf.NodeType.UnsignedLong))
            m_IntegralTime.ChangeFormat(New TypeFormatInfo("SNVT_time_sec"))
            m_DerivativeGain.ChangeFormat(New TypeFormatInfo(Drf.NodeType.UnsignedLong))
            m_DerivativeTime.ChangeFormat(New TypeFormatInfo("SNVT_time_sec"))
            m_DeadBand.ChangeFormat(New TypeFormatInfo(Drf.NodeType.UnsignedLong))
            m_Bias.ChangeFormat(New TypeFormatInfo(Drf.NodeType.UnsignedLong))
            m_Reversed.ChangeFormat(New TypeFormatInfo(Drf.NodeType.UnsignedChar))

            ' m_SerializedData is set only by the deserialization constructor. The keys read here
            ' must match those written in GetObjectData.
            If m_SerializedData IsNot Nothing Then
                'The configuration was retrieved from the serialization info.
                'This means that the object is created from deserialization
                m_ProportionalBand.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("PG"))
                m_IntegralGain.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("IG"))
                m_IntegralTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("IT"))
                m_DerivativeGain.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DG"))
                m_DerivativeTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DT"))
                m_DeadBand.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DB"))
                m_Bias.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("BI"))
                m_Reversed.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("RV"))

                'Cleanup. This data is no more usefull
                m_SerializedData = Nothing
                ' Clearing m_SerializedData first means a later setup call takes the other branch.
                ' Save then commits the loaded values in the container.
                Save()
            Else
                ' A resource that is neither freshly deserialized nor new keeps its current values
                ' untouched.
                If IsNew Then
                    'Set the default value for the objects
                    'Theses values are taking from the Braretix Xpress Tool tools
                    'See file: Quick-Start Guide PID Loops Rev 3.pdf
                    m_ProportionalBand.Value = 40 'Braretix Xpress gives 40% as default value (proportional band ?)
                    m_IntegralGain.Value = 120 'Braretix Xpress gives 120.00. * 1440/min (Integral gain)
                    m_IntegralTime.Value = 300 'Braretix Xpress gives 300 s (for integral rate time)
                    m_DerivativeGain.Value = 120 'Braretix Xpress gives 120.00. * 1440/min (Derivative gain)
                    m_DerivativeTime.Value = 300 'Braretix Xpress gives 300  s (for derivative rate time)
                    m_DeadBand.Value = 0
                    m_Bias.Value = 500
                    m_Reversed.Value = 0

                    Save()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads this PID's record from file 10, so Index 2 reads bytes 30 to 44. If the read
        ''' throws ArgumentOutOfRangeException, the properties keep their current values and the
        ''' success message is still logged. Any other failure is logged and rethrown.
        ''' </summary>
        Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Gpl.Model.Platforms.Platform)
            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPid_ReadConfigurationFromDevice_Reading)
            Try
                Dim fileTransfer As New FileTransfer()
                fileTransfer.FileIndex = 10
                fileTransfer.StartPosition = PidConfigurationSize * Index
                fileTransfer.ReadBufferLength = PidConfigurationSize
                CType(platform.Device, LonDevice).ReadFtpFile(fileTransfer)
                ReadConfigurationFromDevice(fileTransfer.Data)
            Catch ex As ArgumentOutOfRangeException
                '"Ignore" exception. This can occur if there is no pid defined (The external file length is 0 )
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipPid_ReadConfigurationFromDevice_ReadFailed)
                Throw
            End Try
            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPid_ReadConfigurationFromDevice_ReadSucceeded)
        End Sub

        ''' <summary>
        ''' Splits the record in container order, giving each property as many bytes as its current
        ''' RawValue holds. For example, if the first two values are 2 bytes each, the first takes
        ''' bytes 0 to 1 and the second takes bytes 2 to 3. The input must hold at least the sum of
        ''' those lengths, and any extra bytes are ignored.
        ''' </summary>
        Public Overloads Sub ReadConfigurationFromDevice(ByVal configuration() As Byte)
            'Split the returned configuration from the device
            Dim currentIndex As Integer
            Dim config() As Byte
            For Each cp As UnboundConfigurationProperty In m_AllCps.DataEntities
                ' A fresh array is created for each property so that no two properties share a
                ' buffer.
                ReDim config(cp.RawValue.Length - 1)
                Array.Copy(configuration, currentIndex, config, 0, cp.RawValue.Length)
                cp.RawValue = config
                'update currentIndex
                currentIndex += cp.RawValue.Length
            Next
            ' Commits the values just read, as the other loading paths do.
            Save()
        End Sub

        ''' <summary>
        ''' Joins the raw bytes in the same order as InitializeObjects. The result is the record
        ''' that InternalConfigureDevice writes to file 10.
        ''' </summary>
        Public Function GetBinarySettings(ByVal platform As Gpl.Model.Platforms.Platform) As Byte()
            Dim returList As List(Of Byte) = New List(Of Byte)
            returList.AddRange(m_ProportionalBand.RawValue)
            returList.AddRange(m_IntegralGain.RawValue)
            returList.AddRange(m_IntegralTime.RawValue)
            returList.AddRange(m_DerivativeGain.RawValue)
            returList.AddRange(m_DerivativeTime.RawValue)
            returList.AddRange(m_DeadBand.RawValue)
            returList.AddRange(m_Bias.RawValue)
            returList.AddRange(m_Reversed.RawValue)
            Return returList.ToArray()
        End Function

        ''' <summary>
        ''' Each setting is stored as a hex string under a two-letter key, because the property
        ''' fields themselves are marked NonSerialized. InternalSetupResource reads these keys back.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("PG", NeuronChipSerializer.ConvertByteArrayToHexString(m_ProportionalBand.RawValue))
            info.AddValue("IG", NeuronChipSerializer.ConvertByteArrayToHexString(m_IntegralGain.RawValue))
            info.AddValue("IT", NeuronChipSerializer.ConvertByteArrayToHexString(m_IntegralTime.RawValue))
            info.AddValue("DG", NeuronChipSerializer.ConvertByteArrayToHexString(m_DerivativeGain.RawValue))
            info.AddValue("DT", NeuronChipSerializer.ConvertByteArrayToHexString(m_DerivativeTime.RawValue))
            info.AddValue("DB", NeuronChipSerializer.ConvertByteArrayToHexString(m_DeadBand.RawValue))
            info.AddValue("BI", NeuronChipSerializer.ConvertByteArrayToHexString(m_Bias.RawValue))
            info.AddValue("RV", NeuronChipSerializer.ConvertByteArrayToHexString(m_Reversed.RawValue))
        End Sub

        ''' <summary>
        ''' Forwards the measurement system change to every registered property.
        ''' </summary>
        Public Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            For Each entity As UnboundConfigurationProperty In m_AllCps.DataEntities
                entity.ChangeMeasurementSystem(newSystem)
            Next
        End Sub

        ''' <summary>
        ''' Commits all eight properties together through the container.
        ''' </summary>
        Public Overrides Sub Save()
            m_AllCps.Save()
        End Sub

        ''' <summary>
        ''' Reverts all eight properties together through the container.
        ''' </summary>
        Public Overrides Sub Cancel()
            m_AllCps.Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing when the device is offline. The offset is the length of the sent bytes
        ''' times Index, so 15 bytes with Index 3 start at byte 45. The resource version is recorded
        ''' only after WriteFtpFile returns. A failure is logged and rethrown without updating the
        ''' version.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Gpl.Model.Platforms.Platform)
            If platform.DeviceIsOnline Then
                NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPid_ConfigureDevice_SendingConfig)
                Dim fileTransfer As New FileTransfer()
                Try
                    fileTransfer.Data = GetBinarySettings(platform)
                    fileTransfer.FileIndex = 10
                    fileTransfer.StartPosition = fileTransfer.DataLength * Index
                    CType(platform.Device, LonDevice).WriteFtpFile(fileTransfer)
                    'Manage the resource version in the platform
                    ResourceVersionManager.SetResourceVersion(Me, platform)
                    NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPid_ConfigureDevice_SendSucceeded)
                Catch ex As Exception
                    NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipPid_ConfigureDevice_SendFailed)
                    Throw
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Copies the values only when the target is a NeuronChipPid. Any other target is left
        ''' unchanged.
        ''' </summary>
        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
            If TypeOf resource Is NeuronChipPid Then
                Dim pid As NeuronChipPid = CType(resource, NeuronChipPid)
                m_AllCps.CopyTo(pid.m_AllCps)
            End If
        End Sub

#Region "Fields definitions"
        ''' <summary>
        ''' Property fields are excluded from serialization, because their values travel as hex
        ''' strings through GetObjectData.
        ''' </summary>
        <NonSerialized()> _
        Private m_ProportionalBand As New UnboundConfigurationProperty

        <NonSerialized()> _
        Private m_IntegralGain As New UnboundConfigurationProperty

        <NonSerialized()> _
        Private m_IntegralTime As New UnboundConfigurationProperty

        <NonSerialized()> _
        Private m_DerivativeGain As New UnboundConfigurationProperty

        <NonSerialized()> _
        Private m_DerivativeTime As New UnboundConfigurationProperty

        <NonSerialized()> _
        Private m_DeadBand As New UnboundConfigurationProperty

        <NonSerialized()> _
        Private m_Bias As New UnboundConfigurationProperty

        <NonSerialized()> _
        Private m_Reversed As New UnboundConfigurationProperty

        ''' <summary>
        ''' Container holding the eight properties in record order. It is used for splitting device
        ''' data, saving, cancelling and copying.
        ''' </summary>
        <NonSerialized()> _
        Private m_AllCps As New UnboundDataEntityContainer

        ''' <summary>
        ''' Holds the serialization data from the deserialization constructor until
        ''' InternalSetupResource consumes it and sets it back to Nothing.
        ''' </summary>
        <NonSerialized()> _
        Private m_SerializedData As Runtime.Serialization.SerializationInfo

#End Region

#Region "Serialization methods"
        ''' <summary>
        ''' Stores the serialization data instead of reading it at once. InternalSetupResource loads
        ''' it later, after the property formats have been applied.
        ''' </summary>
        Private Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            InitializeObjects()
            m_SerializedData = info
        End Sub

#End Region
    End Class
End Namespace
