' Keeps a damper motor's seven configuration values in memory and moves them between three places:
' binary serialization, a six-byte region of FTP file 16 on a LON device, and configuration
' properties on the device's nvoDamperPos network variable and free programmable object. Each
' value is an UnboundConfigurationProperty registered in one container, so Save and Cancel act on
' all of them together. Deserialized data is held until InternalSetupResource has set every
' property's format, and only then decoded from hex strings. The Read and Configure overloads call
' their VAV-specific partners with a False flag, so one call reads or writes the FTP file only
' once.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Unbound
Imports NLog.LogManager

Namespace Configuration.NeuronChip

    ''' <summary>
    ''' Every field is NonSerialized, so the resource's own state is carried only by the hex strings
    ''' GetObjectData writes and InternalSetupResource reads back.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("Damper Motor")> _
    <LegacyTypeSupported(ResourceType.DamperMotor)> _
    Public Class NeuronChipVavDamperResource
        Inherits ConfigurableResource

        ''' <summary>
        ''' Bytes read from the file region, which holds DriveTime, MinOffTime, Direction and the
        ''' external damper flag in that order; the send times and damper response are not stored in
        ''' it.
        ''' </summary>
        Private Const ConfigurationSize As Integer = 6
        ''' <summary>
        ''' Start of the region for full reads and writes; the external damper flag alone is written
        ''' at the fixed offset 5.
        ''' </summary>
        Private Const ConfigurationOffset As Integer = 0

        <NonSerialized()> _
        Private m_MaxSendTime As New UnboundConfigurationProperty   ' VAV damper size

        <NonSerialized()> _
        Private m_MinSendTime As New UnboundConfigurationProperty  'Damper movement delay

        <NonSerialized()> _
        Private m_DriveTime As New UnboundConfigurationProperty    'Damper transit time

        <NonSerialized()> _
        Private m_MinOffTime As New UnboundConfigurationProperty     'Damper minimum off time

        <NonSerialized()> _
        Private m_Direction As New UnboundConfigurationProperty       'Direction of rotation for motor

        <NonSerialized()> _
        Private m_DamperResponse As New UnboundConfigurationProperty     'Damper response

        <NonSerialized()> _
        Private m_UseExternalDamper As New UnboundConfigurationProperty     'Use external damper

        ''' <summary>
        ''' Save and Cancel act only through this container, so a new property has to be added in
        ''' InitializeObjects or it is never committed or reverted.
        ''' </summary>
        <NonSerialized()> _
        Private m_AllCps As New UnboundDataEntityContainer   'Only one CP group

        ''' <summary>
        ''' Holds the deserialization info from the protected constructor until
        ''' InternalSetupResource decodes it and sets this back to Nothing.
        ''' </summary>
        <NonSerialized()> _
        Private m_SerializedData As System.Runtime.Serialization.SerializationInfo      'To deserialize C# data

        Public ReadOnly Property MaxSendTime() As UnboundConfigurationProperty
            Get
                Return m_MaxSendTime
            End Get
        End Property

        Public ReadOnly Property MinSendTime() As UnboundConfigurationProperty
            Get
                Return m_MinSendTime
            End Get
        End Property

        Public ReadOnly Property DriveTime() As UnboundConfigurationProperty
            Get
                Return m_DriveTime
            End Get
        End Property

        Public ReadOnly Property MinOffTime() As UnboundConfigurationProperty
            Get
                Return m_MinOffTime
            End Get
        End Property

        Public ReadOnly Property Direction() As UnboundConfigurationProperty
            Get
                Return m_Direction
            End Get
        End Property

        Public ReadOnly Property ExternalDamper() As UnboundConfigurationProperty
            Get
                Return m_UseExternalDamper
            End Get
        End Property

        Public ReadOnly Property DamperResponse() As UnboundConfigurationProperty
            Get
                Return m_DamperResponse
            End Get
        End Property

        ''' <summary>
        ''' Create a new damper resource.
        ''' </summary>
        ''' <param name="index">Index of the resource.</param>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)

            InitializeObjects()
        End Sub

        ''' <summary>
        ''' Create a new damper resource with the provided serialized data.
        ''' </summary>
        ''' <param name="info">Information used by deserialization.</param>
        ''' <param name="context">Context of the serialization.</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Field initializers have already created fresh property objects here, so the
            ' container is built the same way as in the index constructor.
            MyBase.New(info, context)

            InitializeObjects()

            ' Serialized version was C#. Read the data 
            m_SerializedData = info
        End Sub

        ''' <summary>
        ''' Called once from each constructor; each of the seven properties is added exactly once.
        ''' </summary>
        Private Sub InitializeObjects()

            ' Add just once, objects can be kept here as opposed to the old type.
            m_AllCps.DataEntities.Add(m_MaxSendTime)
            m_AllCps.DataEntities.Add(m_MinSendTime)
            m_AllCps.DataEntities.Add(m_DriveTime)
            m_AllCps.DataEntities.Add(m_Direction)
            m_AllCps.DataEntities.Add(m_MinOffTime)
            m_AllCps.DataEntities.Add(m_DamperResponse)
            m_AllCps.DataEntities.Add(m_UseExternalDamper)

        End Sub

        ''' <summary>
        ''' Formats are set before any raw value is assigned, both for deserialized data and for
        ''' defaults.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()

            ' Define the formatting
            m_MaxSendTime.ChangeFormat(New TypeFormatInfo("SCPTmaxSendTime"))
            m_MinSendTime.ChangeFormat(New TypeFormatInfo("SCPTminSendTime"))
            m_DriveTime.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedLong))
            m_MinOffTime.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedLong))
            ' The damper response type is looked up with the device's program ID, so
            ' DevicePlatform.Device must be a LonDevice or DirectCast throws InvalidCastException.
            m_DamperResponse.ChangeFormat(New TypeFormatInfo("UCPTdamperResponse", FileScope.First, DirectCast(DevicePlatform.Device, LonDevice).ProgramId))
            m_Direction.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
            m_UseExternalDamper.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))

            ' The keys read here must match the ones GetObjectData writes.
            If m_SerializedData IsNot Nothing Then

                m_MaxSendTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Max"))
                m_MinSendTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Min"))
                m_DriveTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DT"))
                m_MinOffTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MOT"))
                m_Direction.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DIR"))
                m_UseExternalDamper.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("EXTD"))
                m_DamperResponse.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DR"))

                ' Cleanup
                m_SerializedData = Nothing
                ' Clearing m_SerializedData first means a later setup call skips this branch, and
                ' Save then commits the decoded values through the container.
                Save()
            ElseIf IsNew Then
                'Default settings
                m_DriveTime.Value = 950
                m_MinOffTime.Value = 100
                m_DamperResponse.Value = 20
                m_Direction.Value = 0
                m_UseExternalDamper.Value = 0

                Save()
            End If


        End Sub

        ''' <summary>
        ''' Values are copied only when the target is also a damper resource; any other type still
        ''' goes through the base copy below.
        ''' </summary>
        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)

            Dim inputResource As NeuronChipVavDamperResource = TryCast(resource, NeuronChipVavDamperResource)

            If inputResource IsNot Nothing Then
                inputResource.ResourceFormat = ResourceFormat
                inputResource.MaxSendTime.Value = MaxSendTime.Value
                inputResource.MinSendTime.Value = MinSendTime.Value
                inputResource.DriveTime.Value = DriveTime.Value
                inputResource.MinOffTime.Value = MinOffTime.Value
                inputResource.Direction.Value = Direction.Value
                inputResource.ExternalDamper.Value = ExternalDamper.Value
                inputResource.DamperResponse.Value = DamperResponse.Value

            End If

            MyBase.CopyTo(resource)
        End Sub

        ''' <summary>
        ''' Each RawValue is stored as a hex string under a short key, which InternalSetupResource
        ''' turns back into bytes.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            info.AddValue("Max", NeuronChipSerializer.ConvertByteArrayToHexString(m_MaxSendTime.RawValue))
            info.AddValue("Min", NeuronChipSerializer.ConvertByteArrayToHexString(m_MinSendTime.RawValue))
            info.AddValue("DT", NeuronChipSerializer.ConvertByteArrayToHexString(m_DriveTime.RawValue))
            info.AddValue("MOT", NeuronChipSerializer.ConvertByteArrayToHexString(m_MinOffTime.RawValue))
            info.AddValue("DIR", NeuronChipSerializer.ConvertByteArrayToHexString(m_Direction.RawValue))
            info.AddValue("EXTD", NeuronChipSerializer.ConvertByteArrayToHexString(m_UseExternalDamper.RawValue))
            info.AddValue("DR", NeuronChipSerializer.ConvertByteArrayToHexString(m_DamperResponse.RawValue))
        End Sub

        ''' <summary>
        ''' Reads the configuration of a damper object from the platform.
        ''' </summary>
        ''' <param name="platform">The platform to read from.</param>
        Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platform)
            ' True means a full read: FTP fields, send times and damper response.
            ReadConfigurationFromDevice(platform, True)
        End Sub

        ''' <summary>
        ''' Reads the configuration of a damper object from the platform.
        ''' </summary>
        ''' <param name="platform">The platform to read from.</param>
        Public Overloads Sub ReadConfigurationFromDevice(ByVal platform As Platform, ByVal readVAVUniqueParameters As Boolean)

            GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavDamperResource_ReadConfigurationFromDevice_Reading)
            Dim file As FileTransfer
            Dim target As Byte()
            Dim arrayIndex As Integer
            ' The file is read first, then the send times from nvoDamperPos, then optionally the
            ' damper response; Save runs only if every step succeeds.
            Try
                file = New FileTransfer()
                ' File 16 holds the damper settings, and only the six bytes from
                ' ConfigurationOffset are requested.
                file.FileIndex = 16
                file.StartPosition = ConfigurationOffset
                file.ReadBufferLength = ConfigurationSize
                DirectCast(platform.Device, LonDevice).ReadFtpFile(file)

                If readVAVUniqueParameters Then
                    ' Must pass an array since ReadFtpFile always returns the dump of the FTP Data (not just changes).
                    target = New Byte(m_DriveTime.RawValue.Length - 1) {}
                    ' arrayIndex starts at 0 because VB sets Integer locals to zero. Each field
                    ' copies RawValue.Length bytes and the index then advances by the property's
                    ' Length. The hard-coded 5 in the Else branch and the six-byte size imply
                    ' DriveTime at 0–1, MinOffTime at 2–3, Direction at 4 and the external damper
                    ' flag at 5.
                    Array.Copy(file.Data, arrayIndex, target, 0, m_DriveTime.RawValue.Length)
                    m_DriveTime.RawValue = target
                    arrayIndex = arrayIndex + m_DriveTime.Length

                    target = New Byte(m_MinOffTime.RawValue.Length - 1) {}
                    Array.Copy(file.Data, arrayIndex, target, 0, m_MinOffTime.RawValue.Length)
                    m_MinOffTime.RawValue = target
                    arrayIndex = arrayIndex + m_MinOffTime.Length

                    target = New Byte(m_Direction.RawValue.Length - 1) {}
                    Array.Copy(file.Data, arrayIndex, target, 0, m_Direction.RawValue.Length)
                    m_Direction.RawValue = target
                    arrayIndex = arrayIndex + m_Direction.Length
                Else
                    ' Need to manually set external damper index, since not reading first 5 bytes.
                    '  Read directly below
                    arrayIndex = 5
                End If

                ' Both branches meet here, so the external damper flag is read on every call.
                target = New Byte(m_UseExternalDamper.RawValue.Length - 1) {}
                Array.Copy(file.Data, arrayIndex, target, 0, m_UseExternalDamper.RawValue.Length)
                m_UseExternalDamper.RawValue = target
                ' Retrieve information from SNVTs
                ' This can cause a problem with ARC156 devices since they deal with network configs which don't deal with native array such as Text
                Dim nvo As INetworkVariable = DirectCast(DirectCast(platform, Platforms.NeuronChip.NeuronChipPlatform).Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoDamperPos"), INetworkVariable)

                ' The send times come from the configuration properties on nvoDamperPos with type
                ' indexes 49 and 52; each is refreshed before its RawValue is copied into the
                ' local property.
                Dim cpSendTime As IConfigurationProperty = DirectCast(nvo.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False), IConfigurationProperty)
                cpSendTime.Refresh(False)
                m_MaxSendTime.RawValue = cpSendTime.RawValue
                cpSendTime = DirectCast(nvo.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False), IConfigurationProperty)
                cpSendTime.Refresh(False)
                m_MinSendTime.RawValue = cpSendTime.RawValue

                If (readVAVUniqueParameters) Then
                    ' False stops the callee from reading the FTP file again, so only the damper
                    ' response is fetched.
                    ReadVAVUniqueParametersFromDevice(platform, False)
                End If
                ' Commits the properties assigned above.
                Save()
                ' This case can occur if attempted on VPC3 which does not have user programs
            Catch ex As ArgumentOutOfRangeException
                'ArgumentOutOfRangeException thrown on VPCTU3 since it doesn't support user programs or FTP for Damper P config file
            Catch ex As Exception
                ' Any other failure is logged and rethrown with Throw, which keeps the original
                ' stack trace.
                GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipVavDamperResource_ReadConfigurationFromDevice_ReadFailed)
                Throw
            End Try
            ' The success message is also logged after a swallowed ArgumentOutOfRangeException,
            ' when Save was not called.
            GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavDamperResource_ReadConfigurationFromDevice_ReadSucceeded)

        End Sub

        ''' <summary>
        ''' Reads the configuration of a damper object from the platform.
        ''' </summary>
        ''' <param name="platform">The platform to read from.</param>
        Public Overloads Sub ReadVAVUniqueParametersFromDevice(ByVal platform As Platform, ByVal readFtpParameters As Boolean)
            Dim cpDamperResponse As IConfigurationProperty
            ' With readFtpParameters False, only the damper response is read;
            ' ReadConfigurationFromDevice calls it that way after parsing the file itself.
            If (readFtpParameters) Then
                Dim file As New FileTransfer()
                file.FileIndex = 16
                file.StartPosition = ConfigurationOffset
                file.ReadBufferLength = ConfigurationSize
                DirectCast(platform.Device, LonDevice).ReadFtpFile(file)

                Dim arrayIndex As Integer

                Dim target As Byte()

                ' Must pass an array since ReadFtpFile always returns the dump of the FTP Data (not just changes).
                target = New Byte(m_DriveTime.RawValue.Length - 1) {}
                ' Same parsing as ReadConfigurationFromDevice, but it stops after Direction, so
                ' m_UseExternalDamper is left unchanged.
                Array.Copy(file.Data, arrayIndex, target, 0, m_DriveTime.RawValue.Length)
                m_DriveTime.RawValue = target
                arrayIndex = arrayIndex + m_DriveTime.Length

                target = New Byte(m_MinOffTime.RawValue.Length - 1) {}
                Array.Copy(file.Data, arrayIndex, target, 0, m_MinOffTime.RawValue.Length)
                m_MinOffTime.RawValue = target
                arrayIndex = arrayIndex + m_MinOffTime.Length

                target = New Byte(m_Direction.RawValue.Length - 1) {}
                Array.Copy(file.Data, arrayIndex, target, 0, m_Direction.RawValue.Length)
                m_Direction.RawValue = target
            End If

            ' The damper response lives on the platform's free programmable object, found by the
            ' platform's DamperResponseTypeIndex, not on nvoDamperPos. Exceptions are not caught
            ' in this method.
            cpDamperResponse = DirectCast(DirectCast(DirectCast(platform, Platforms.NeuronChip.NeuronChipPlatform).GetFreeProgObject(), ILonObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.DamperResponseTypeIndex), False), IConfigurationProperty)
            cpDamperResponse.Refresh(False)
            m_DamperResponse.RawValue = cpDamperResponse.RawValue

            ' Commits whatever this call read, through the container.
            Save()
        End Sub

        Public Overrides Sub Save()
            ' Commits all seven properties at once.
            m_AllCps.Save()
        End Sub

        Public Overrides Sub Cancel()
            ' Reverts all seven properties together.
            m_AllCps.Cancel()
        End Sub

        ''' <summary>
        ''' The byte order must match the order in which the read methods parse file 16; with the
        ''' implied layout the result is six bytes written from offset 0.
        ''' </summary>
        Private Function GetBinarySettings() As Byte()
            Dim totalList As New List(Of Byte)
            totalList.AddRange(m_DriveTime.RawValue)
            totalList.AddRange(m_MinOffTime.RawValue)
            totalList.AddRange(m_Direction.RawValue)
            totalList.AddRange(m_UseExternalDamper.RawValue)
            Return totalList.ToArray()
        End Function

        ''' <summary>
        ''' Configures the device with the properties of this object.
        ''' </summary>
        ''' <param name="platform">The platform to configure.</param>
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)
            ' True writes the FTP file, the send times and the damper response.
            ConfigureDevice(platform, True)
        End Sub

        ''' <summary>
        ''' Configures the device with the properties of this object.
        ''' </summary>
        ''' <param name="platform">The platform to configure.</param>
        Public Overloads Sub ConfigureDevice(ByVal platform As Platform, ByVal saveVAVUniqueParameters As Boolean)
            ' When the device is offline nothing is written, logged or thrown.
            If platform.DeviceIsOnline Then
                GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavDamperResource_ConfigureDevice_SendingConfig)
                Dim file As New FileTransfer()
                Try
                    If saveVAVUniqueParameters Then
                        file.Data = GetBinarySettings()
                        file.FileIndex = 16
                        file.StartPosition = ConfigurationOffset
                        DirectCast(platform.Device, LonDevice).WriteFtpFile(file)
                    Else
                        ' Only m_UseExternalDamper's bytes are sent, starting at offset 5, the
                        ' same position the partial read uses.
                        file.Data = m_UseExternalDamper.RawValue
                        file.FileIndex = 16
                        file.StartPosition = 5
                        DirectCast(platform.Device, LonDevice).WriteFtpFile(file)
                    End If
                    ' Retrieve information from SNVTs
                    Dim nvo As INetworkVariable = DirectCast(DirectCast(platform, Platforms.NeuronChip.NeuronChipPlatform).Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoDamperPos"), INetworkVariable)

                    ' The send times are written back to the same nvoDamperPos configuration
                    ' properties the read uses, type indexes 49 and 52, and each is saved right
                    ' after its RawValue is set.
                    Dim cpMaxSendTime As IConfigurationProperty = DirectCast(nvo.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False), IConfigurationProperty)
                    cpMaxSendTime.RawValue = m_MaxSendTime.RawValue
                    cpMaxSendTime.Save(True)
                    Dim cpMinSendTime As IConfigurationProperty = DirectCast(nvo.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False), IConfigurationProperty)
                    cpMinSendTime.RawValue = m_MinSendTime.RawValue
                    cpMinSendTime.Save(True)

                    If (saveVAVUniqueParameters) Then
                        ' False keeps the callee from writing the FTP file a second time; only the
                        ' damper response is sent.
                        ConfigureVAVUniqueParameters(platform, False)
                    End If
                    GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavDamperResource_ConfigureDevice_SendSucceeded)
                Catch ex As Exception
                    ' The failure is logged and rethrown unchanged.
                    GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipVavDamperResource_ConfigureDevice_SendFailed)
                    Throw
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Configures the device with the properties of this object.
        ''' </summary>
        ''' <param name="platform">The platform to configure.</param>
        Public Overloads Sub ConfigureVAVUniqueParameters(ByVal platform As Platform, ByVal writeFtpParameters As Boolean)
            ' Like ConfigureDevice, this does nothing when the device is offline.
            If platform.DeviceIsOnline Then
                If writeFtpParameters Then
                    ' Unlike GetBinarySettings, this leaves out the external damper byte, so only
                    ' the first three fields are written from offset 0.
                    Dim totalList As New List(Of Byte)
                    totalList.AddRange(m_DriveTime.RawValue)
                    totalList.AddRange(m_MinOffTime.RawValue)
                    totalList.AddRange(m_Direction.RawValue)

                    Dim ftpFile As New FileTransfer()
                    ftpFile.Data = totalList.ToArray()
                    ftpFile.FileIndex = 16
                    ftpFile.StartPosition = ConfigurationOffset
                    DirectCast(platform.Device, LonDevice).WriteFtpFile(ftpFile)

                End If
                ' The damper response is written to the free programmable object's property, the
                ' same one ReadVAVUniqueParametersFromDevice reads.
                Dim freeConfig As IConfigurationProperty = DirectCast(DirectCast(DirectCast(platform, Platforms.NeuronChip.NeuronChipPlatform).GetFreeProgObject(), ILonObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.DamperResponseTypeIndex), False), IConfigurationProperty)
                freeConfig.RawValue = m_DamperResponse.RawValue
                freeConfig.Save(True)
            End If
        End Sub

    End Class

End Namespace
