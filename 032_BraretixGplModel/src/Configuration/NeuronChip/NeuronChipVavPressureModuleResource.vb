' Models a Neuron Chip pressure sensor resource whose settings live partly in device file 16 and
' partly in configuration properties of the nvoDiffPressure network variable. Five unbound
' properties hold the values and are grouped in m_AllCps, so Save and Cancel act on them together.
' The Format setter and ReadConfigurationFromDevice keep the pressure unit and the format name
' consistent. SetResourceFormat derives the format from the project's measurement system, saves,
' and pushes the unit to the device. Persistence uses hex strings in GetObjectData, and those are
' applied lazily by InternalSetupResource after deserialization.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Unbound
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports System.Runtime.Serialization
Imports NLog

Namespace Configuration.NeuronChip
''' <summary>
''' override of VavPressureModuleResource per the Configuration Guide
''' </summary>
''' <remarks></remarks>
<Serializable(), Description("Pressure Sensor")>
<LegacyTypeSupported(ResourceType.PressureSensor)>
Partial Public Class NeuronChipVavPressureModuleResource
    Inherits ConfigurableResource
    Implements INetworkVariableChangeableType

#Region "define data offsets"
    ''' <summary>
    ''' Offsets are byte positions in device file 16: the configuration window covers bytes 7 to 11
    ''' and the zero-calibration window covers bytes 9 to 11, so the two overlap.
    ''' </summary>
    Private Const ConfigurationSize As Integer = 5
    Private Const ConfigurationOffset As Integer = 7 'Starts at 7
    Private Const ZeroCalibrationSize As Integer = 3
    Private Const ZeroCalibrationOffset As Integer = 9 'Starts at 9
#End Region

    ''' <summary>
    ''' Pressure unit
    ''' </summary>
    ''' <remarks>Decimal value pages at 16 : 0xEC12 + Offset 8 (0x8)</remarks>
    Enum PressureUnits
        ''' <summary>
        ''' These are the raw values held by PressureUnit; the Format setter maps format names to
        ''' them and ReadConfigurationFromDevice maps them back.
        ''' </summary>
        MiliInchOfWater = 0
        InchOfWater = 1
        Pascal = 2
    End Enum
#Region "Private members"
    ''' <summary>
    ''' Marked NonSerialized because their bytes are written by hand as hex strings in GetObjectData
    ''' and restored in InternalSetupResource.
    ''' </summary>
    <NonSerialized> Private m_PresureUnit As UnboundConfigurationProperty = New UnboundConfigurationProperty
    <NonSerialized> Private m_UseFilter As UnboundConfigurationProperty = New UnboundConfigurationProperty
    <NonSerialized> Private m_MaxSendTime As UnboundConfigurationProperty = New UnboundConfigurationProperty
    <NonSerialized> Private m_MinSendTime As UnboundConfigurationProperty = New UnboundConfigurationProperty
    <NonSerialized> Private m_ZeroCalibrationDone As UnboundConfigurationProperty = New UnboundConfigurationProperty

    <NonSerialized> Private m_NvType As TypeFormatInfo
    <NonSerialized> Private m_Format As TypeFormatInfo
    ''' <summary>
    ''' Filled by InitializeObjects; Save and Cancel go through this container, so a property left
    ''' out of it would not be committed or rolled back.
    ''' </summary>
    <NonSerialized> Private m_AllCps As UnboundDataEntityContainer = New UnboundDataEntityContainer
    ''' <summary>
    ''' Holds deserialized data from the protected constructor until InternalSetupResource consumes
    ''' it.
    ''' </summary>
    <NonSerialized> Private m_SerializedData As SerializationInfo
#End Region

#Region "Properties"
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
            ' Setting Nothing stores Nothing but leaves the unit untouched; a name matching none
            ' of the three branches also leaves the unit unchanged.
            If m_Format Is Nothing Then Return
            ' For example, "snvt_press_p#si" matches the first branch because the comparison
            ' ignores case, and the unit becomes Pascal (2).
            If String.Equals(m_Format.FormatName, "SNVT_press_p#SI", StringComparison.InvariantCultureIgnoreCase) Then
                m_PresureUnit.Value = PressureUnits.Pascal
            ElseIf String.Equals(m_Format.FormatName, "SNVT_press_p#US", StringComparison.InvariantCultureIgnoreCase) Then
                m_PresureUnit.Value = PressureUnits.InchOfWater
            ElseIf String.Equals(m_Format.FormatName, "UNVT_press_p#US_milli", StringComparison.InvariantCultureIgnoreCase) Then
                m_PresureUnit.Value = PressureUnits.MiliInchOfWater
            End If
        End Set
    End Property

    Public ReadOnly Property MaxSendTime As UnboundConfigurationProperty
        Get
            Return m_MaxSendTime
        End Get
    End Property

    Public ReadOnly Property MinSendTime As UnboundConfigurationProperty
        Get
            Return m_MinSendTime
        End Get
    End Property

    Public ReadOnly Property PressureUnit As UnboundConfigurationProperty
        Get
            Return m_PresureUnit
        End Get
    End Property

    Public ReadOnly Property UseFilter As UnboundConfigurationProperty
        Get
            Return m_UseFilter
        End Get
    End Property

    Public ReadOnly Property ZeroCalibrationDone As UnboundConfigurationProperty
        Get
            Return m_ZeroCalibrationDone
        End Get
    End Property

    Public Overrides Property ResourceFormat As PortFormat
        Get
            Return MyBase.ResourceFormat
        End Get
        Set(value As PortFormat)
            MyBase.ResourceFormat = value
            Dim sensor As FlowSensor
            ' Each resource user that is a FlowSensor gets the same format on its PressureOutput,
            ' keeping the sensor output in step with this resource.
            For Each user As ResourceUserInfo In ResourceUsers
                sensor = TryCast(user.User, FlowSensor)
                If sensor IsNot Nothing Then
                    sensor.PressureOutput.Format = value
                End If
            Next
        End Set
    End Property
#End Region

#Region "Construction"
    Public Sub New(index As Integer)
        MyBase.New(index)
        InitializeObjects()
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
        InitializeObjects() ' Must be done prior user notification
        ' The stored info is applied later by InternalSetupResource, once the property formats are
        ' set.
        m_SerializedData = info
    End Sub
#End Region

    Private Sub InitializeObjects()
        m_AllCps.DataEntities.Add(m_PresureUnit)
        m_AllCps.DataEntities.Add(m_UseFilter)
        m_AllCps.DataEntities.Add(m_MaxSendTime)
        m_AllCps.DataEntities.Add(m_MinSendTime)
        m_AllCps.DataEntities.Add(m_ZeroCalibrationDone)
    End Sub

    Protected Overrides Sub InternalSetupResource()
        ' Formats are assigned before any raw bytes below, so the restored bytes are read under
        ' the right type.
        m_MaxSendTime.ChangeFormat(New TypeFormatInfo("SCPTmaxSendTime"))
        m_MinSendTime.ChangeFormat(New TypeFormatInfo("SCPTminSendTime"))

        m_PresureUnit.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
        m_UseFilter.ChangeFormat(New TypeFormatInfo(NodeType.BitField))
        m_ZeroCalibrationDone.ChangeFormat(New TypeFormatInfo(NodeType.BitField))

        ' Runs only after deserialization; ZeroCalibrationDone is not part of the stored data and
        ' is filled only by SynchronizeZeroCalibrationDone.
        If m_SerializedData IsNot Nothing Then
            m_MaxSendTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Max"))
            m_MinSendTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Min"))
            m_PresureUnit.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("PU"))
            m_UseFilter.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("PUF"))

            Dim typetext = m_SerializedData.GetString("Type")

            ' GetObjectData writes an empty string when no type or format is set, and these checks
            ' skip that case, leaving the field unset.
            If Not String.IsNullOrEmpty(typetext) Then
                m_NvType = New TypeFormatInfo(typetext)
            End If

            Dim formattext = m_SerializedData.GetString("Format")
            If Not String.IsNullOrEmpty(formattext) Then
                ' The field is set directly, not through the Format setter, so the restored
                ' PressureUnit byte is not overwritten. ResourceFormat is still rebuilt, which
                ' also updates any flow sensor outputs.
                m_Format = New TypeFormatInfo(formattext)
                If m_Format IsNot Nothing Then ResourceFormat = New DrfFormat(m_Format)
            End If

            ' Cleared so a later setup does not reapply stale data, then the restored values are
            ' committed.
            m_SerializedData = Nothing

            Save()
        End If
    End Sub

    ''' <summary>
    ''' Force Format tu nvoDiffPressure Output connect format SNVT_press_p or UNVT_press_p#US_milli
    ''' as the length of the flow sensor depends on the SNVT
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetResourceFormat() Implements INetworkVariableChangeableType.SetResourceFormat
        SetResourceFormat(True)
    End Sub

    ''' <param name="useProjectMeasurementSystem">true to set the format from the project's measurement system, false to keep the current format</param>
    Public Sub SetResourceFormat(ByVal useProjectMeasurementSystem As Boolean)
        ' With a metric project the format becomes "SNVT_press_p#SI"; otherwise it becomes
        ' "UNVT_press_p#US_milli", scoped to the device program ID. Either assignment goes through
        ' the Format setter and so also updates PressureUnit. With False, the current Format is
        ' simply reapplied.
        If useProjectMeasurementSystem Then
            If Me.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                Format = New TypeFormatInfo("SNVT_press_p#SI")
            Else
                Format = New TypeFormatInfo("UNVT_press_p#US_milli", FileScope.First, DirectCast(DevicePlatform.Device, LonDevice).ProgramId)
            End If
        End If
        ' The order matters: the unit is already set, the resource format is fixed with AutoSelect
        ' off, the values are saved, and only then is the unit byte written to the device.
        If Format IsNot Nothing Then
            ResourceFormat = New DrfFormat(Format)
            DirectCast(ResourceFormat, DrfFormat).AutoSelect = False
            Save()
            SendPressureUnit(DevicePlatform)

        End If
    End Sub

    ''' <summary>
    ''' Used to copy a non-connected resource.
    ''' </summary>
    ''' <param name="resource"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
        ' A target of another type still gets the base-class copy; only the pressure-specific
        ' fields are skipped.
        Dim realResource As NeuronChipVavPressureModuleResource = TryCast(resource, NeuronChipVavPressureModuleResource)
        If realResource IsNot Nothing Then
            realResource.NvType = NvType
            realResource.Format = Format
            realResource.ResourceFormat = ResourceFormat
            realResource.MaxSendTime.Value = MaxSendTime.Value
            realResource.MinSendTime.Value = MinSendTime.Value
            realResource.PressureUnit.Value = PressureUnit.Value
            realResource.UseFilter.Value = UseFilter.Value
            realResource.ZeroCalibrationDone.Value = ZeroCalibrationDone.Value
        End If

        MyBase.CopyTo(resource)
    End Sub

    ''' <summary>
    ''' Read the configuration from the device and sets the object properties
    ''' </summary>
    ''' <param name="platform">Platform</param>
    ''' <remarks></remarks>
    Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platform)

        LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_ReadConfigurationFromDevice_Reading)

        Try
            Dim ftr = New FileTransfer()
            ' The read covers 5 bytes starting at file byte 7, so ftr.Data(0) is file byte 7.
            ftr.FileIndex = 16
            ftr.StartPosition = ConfigurationOffset
            ftr.ReadBufferLength = ConfigurationSize
            DirectCast(platform.Device, LonDevice).ReadFtpFile(ftr)

            ' Each buffer takes its size from the property's current raw value length, so the
            ' formats from InternalSetupResource must already be applied. UseFilter takes the
            ' bytes starting at Data(0), and PressureUnit the bytes starting at Data(1).
            Dim buffer As Byte() = New Byte(m_UseFilter.RawValue.Length - 1) {}
            Array.Copy(ftr.Data, 0, buffer, 0, m_UseFilter.RawValue.Length)
            m_UseFilter.RawValue = buffer

            buffer = New Byte(m_PresureUnit.RawValue.Length - 1) {}
            Array.Copy(ftr.Data, 1, buffer, 0, m_PresureUnit.RawValue.Length)
            m_PresureUnit.RawValue = buffer

            ' The unit read from the device picks the format. Any value outside the enumeration
            ' falls back to the SI format, like Pascal.
            If m_PresureUnit.Value = PressureUnits.Pascal Then
                m_Format = New TypeFormatInfo("SNVT_press_p#SI")
            ElseIf m_PresureUnit.Value = PressureUnits.InchOfWater Then
                m_Format = New TypeFormatInfo("SNVT_press_p#US")
            ElseIf m_PresureUnit.Value = PressureUnits.MiliInchOfWater Then
                m_Format = New TypeFormatInfo("UNVT_press_p#US_milli", FileScope.First, DirectCast(platform.Device, LonDevice).ProgramId)
            Else
                m_Format = New TypeFormatInfo("SNVT_press_p#SI")
            End If

            ' The send times are not in file 16; they come from configuration properties on the
            ' nvoDiffPressure network variable.
            Dim netvar As INetworkVariable = DirectCast(DirectCast(platform, NeuronChipPlatform).Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoDiffPressure"), INetworkVariable)

            Dim u As IConfigurationProperty

            ' The property with type index 49 supplies the MaxSendTime bytes and the one with 52
            ' supplies the MinSendTime bytes, each refreshed before its RawValue is copied.
            u = DirectCast(netvar.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False), IConfigurationProperty)
            u.Refresh(False)
            m_MaxSendTime.RawValue = u.RawValue

            u = DirectCast(netvar.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False), IConfigurationProperty)
            u.Refresh(False)
            m_MinSendTime.RawValue = u.RawValue


            ' Commits every value read above; after a failure the error is logged and rethrown, so
            ' the success message is never logged.
            Save()

        Catch ex As Exception
            LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_ReadConfigurationFromDevice_ReadFailed)
            Throw
        End Try

        LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_ReadConfigurationFromDevice_ReadSucceeded)

    End Sub

#Region "Serialization"

    ''' <summary>
    ''' Get all settings as a byte array
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBinarySettings(ByVal platform As Platform) As Byte()
        ' The layout is UseFilter bytes followed by PressureUnit bytes, the same order in which
        ' ReadConfigurationFromDevice splits the data it reads back from offset 7.
        Dim data = New List(Of Byte)
        data.AddRange(m_UseFilter.RawValue)
        data.AddRange(m_PresureUnit.RawValue)
        Return data.ToArray
    End Function

    Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        ' These keys pair one-to-one with the GetString calls in InternalSetupResource; renaming
        ' one side breaks loading of saved projects.
        info.AddValue("Max", NeuronChipSerializer.ConvertByteArrayToHexString(m_MaxSendTime.RawValue))
        info.AddValue("Min", NeuronChipSerializer.ConvertByteArrayToHexString(m_MinSendTime.RawValue))
        info.AddValue("PU", NeuronChipSerializer.ConvertByteArrayToHexString(m_PresureUnit.RawValue))
        info.AddValue("PUF", NeuronChipSerializer.ConvertByteArrayToHexString(m_UseFilter.RawValue))
        'Add this as this is a trap for new type of floats introduced later. That would simply make the project incompatible.
        If m_NvType IsNot Nothing Then
            info.AddValue("Type", m_NvType.FullTypeName)
        Else
            ' An empty string, rather than no entry, keeps GetString in InternalSetupResource from
            ' failing when no type is set.
            info.AddValue("Type", String.Empty)
        End If

        If m_Format IsNot Nothing Then
            info.AddValue("Format", m_Format.FullFormatName)
        Else
            info.AddValue("Format", String.Empty)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' send the Config to the device
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)

        ' Offline devices are skipped silently; failures while writing are logged and rethrown to
        ' the caller.
        If Not platform.DeviceIsOnline Then Exit Sub

        LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_ConfigureDevice_SendingConfig)

        Dim transfer = New FileTransfer()
        Try
            ' Written at file byte 7, so UseFilter lands at byte 7 and the unit right after it.
            transfer.Data = Me.GetBinarySettings(platform)
            transfer.FileIndex = 16
            transfer.StartPosition = ConfigurationOffset
            DirectCast(platform.Device, LonDevice).WriteFtpFile(transfer)
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_ConfigureDevice_SendSucceeded)
        Catch ex As Exception
            LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_ConfigureDevice_SendFailed)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Send the Pressure Unit Config to the device
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SendPressureUnit(ByVal platform As Platform)
        If Not platform.DeviceIsOnline Then Exit Sub

        LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_SendPressureUnit_SendingConfig)

        Dim transfer = New FileTransfer()

        Try
            ' This sends the same bytes to the same position as InternalConfigureDevice; only the
            ' log messages differ.
            transfer.Data = Me.GetBinarySettings(platform)
            transfer.FileIndex = 16
            transfer.StartPosition = 7
            DirectCast(platform.Device, LonDevice).WriteFtpFile(transfer)
        Catch ex As Exception
            LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_SendPressureUnit_SendFailed)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Read the zero calibration done from  the device and sets the object properties
    ''' </summary>
    ''' <param name="platform">Platform</param>
    ''' <remarks>3 bytes at offset (of VAV configuration) 9</remarks>
    Public Sub SynchronizeZeroCalibrationDone(ByVal platform As Platform)

        If Not platform.DeviceIsOnline Then Exit Sub

        LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_SyncronizeZeroCalibrationDone_ReadingCalibration)

        Dim transfer = New FileTransfer()
        Try
            transfer.FileIndex = 16
            transfer.StartPosition = ZeroCalibrationOffset
            transfer.ReadBufferLength = ZeroCalibrationSize
            DirectCast(platform.Device, LonDevice).ReadFtpFile(transfer)

            ' The buffer holds file bytes 9, 10 and 11.
            Dim myBuffer = New Byte(2) {}
            Array.Copy(transfer.Data, 0, myBuffer, 0, ZeroCalibrationSize)

            ' Only the exact sequence 7F FF FF yields 0; any other bytes, for example 00 12 34,
            ' yield 1.
            If Not (myBuffer(0) = &H7F) Or Not (myBuffer(1) = &HFF) Or Not (myBuffer(2) = &HFF) Then
                myBuffer = New Byte(0) {}
                myBuffer(0) = 1
            Else
                myBuffer = New Byte(0) {}
                myBuffer(0) = 0
            End If

            m_ZeroCalibrationDone.RawValue = myBuffer

        Catch ex As Exception
            LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipVavPressureModuleResource_SyncronizeZeroCalibrationDone_ReadFailed)
            Throw
        End Try


    End Sub

#Region "Persistence"
    Public Overrides Sub Save()
        ' This covers the five unbound properties; NvType and Format are plain fields that are
        ' persisted only through GetObjectData.
        m_AllCps.Save()

    End Sub

    Public Overrides Sub Cancel()
        m_AllCps.Cancel()
    End Sub
#End Region


    Protected Overrides Sub OnMeasurementSystemChanged(newSystem As MeasurementSystem)
        ' A change of measurement system re-derives the format from the project, saves it, and
        ' sends the new unit to the device when it is online.
        SetResourceFormat(True)

    End Sub

End Class
End Namespace
