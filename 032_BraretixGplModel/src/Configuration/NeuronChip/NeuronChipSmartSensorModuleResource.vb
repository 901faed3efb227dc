' Keeps a smart sensor module's settings as unbound configuration properties and moves them
' between the serialized project data, the device's smart sensor file, and the output resources
' and blocks that use them. The module type decides which outputs exist. BuildConfiguration
' rebuilds the output list, reconciles the owned NeuronChipSmartSensorOutputResource relations and
' sends the list to each SmartSensorModule user. The file layout comes from the order of the
' property groups built in InitializeObjects, which ReadConfigurationFromDevice and
' GetBinarySettings both walk. Serialized bytes are held from the deserialization constructor
' until InternalSetupResource has set the formats, and m_Loading keeps module type changes from
' rebuilding outputs during that setup.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.Targets
Imports Braretix.Gpl.Model.Configuration.SpinChip
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Network.Data.Lon.Drf
Imports System.Runtime.Serialization


Namespace Configuration.NeuronChip

  ''' <summary>
  ''' Resource for the smart sensor module. 
  ''' </summary>
  <Serializable()> <LegacyTypeSupported(ResourceType.SmartSensorModule), Description("Smart Sensor Module")> Public Class NeuronChipSmartSensorModuleResource
    Inherits ConfigurableResource

#Region "Constructors"

    ''' <summary>
    ''' Used for a resource created at runtime. The custom lists get their entries here, while
    ''' formats and default values are applied later by InternalSetupResource.
    ''' </summary>
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
      ' Initialize our objects
      InitializeObjects()
    End Sub

    ''' <summary>
    ''' Deserialization constructor. The stored values are not read here; the SerializationInfo is
    ''' kept in m_SerializedData and read in InternalSetupResource after the property formats have
    ''' been set.
    ''' </summary>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' Initialize our objects
      InitializeObjects()
      ' Keep the data around for now
      m_SerializedData = info
    End Sub

#End Region

#Region "Private members"

    ''' <summary>
    ''' Fixed byte width of each description in the device file and in GetBinarySettings, whatever
    ''' the length of the description's raw value.
    ''' </summary>
    Private Const DescriptionSize As Integer = 8
    ''' <summary>
    ''' Number of custom entries, each a decimals, unit and description triple; InitializeObjects
    ''' gives each of the three lists this many properties.
    ''' </summary>
    Private Const NumberOfCustomConfig As Integer = 8
    ''' <summary>
    ''' Only this many leading bytes of the fan speed flag are read from or written to the device
    ''' file.
    ''' </summary>
    Private Const FanSpeedSizeInBytes As Integer = 1
    ''' <summary>
    ''' Number of bytes requested from the start of the device's smart sensor file in
    ''' ReadConfigurationFromDevice.
    ''' </summary>
    Private Const ConfigurationFileSize As Integer = 107

#End Region

#Region "Resource configuration properties"

    ' All the configuration properties
    <NonSerialized()> Private m_HomePageFlag As New UnboundConfigurationProperty
    <NonSerialized()> Private m_DisplayFlag As New UnboundConfigurationProperty
    <NonSerialized()> Private m_UseSiTempUnit As New UnboundConfigurationProperty
    <NonSerialized()> Private m_FanSpeedFlag As New UnboundConfigurationProperty
    <NonSerialized()> Private m_DefaultFanSpeed As New UnboundConfigurationProperty
    <NonSerialized()> Private m_HvacModeFlag1 As New UnboundConfigurationProperty
    <NonSerialized()> Private m_HvacModeFlag2 As New UnboundConfigurationProperty
    <NonSerialized()> Private m_WelcomeMessage As New UnboundConfigurationProperty

    ''' <summary>
    ''' These three lists run in parallel by entry index, 0 to NumberOfCustomConfig - 1. Entry i of
    ''' each list belongs together, and the file stores them interleaved entry by entry.
    ''' </summary>
    <NonSerialized()> Private m_NumberOfDecimals As New List(Of UnboundConfigurationProperty)
    <NonSerialized()> Private m_Units As New List(Of UnboundConfigurationProperty)
    <NonSerialized()> Private m_Descriptions As New List(Of UnboundConfigurationProperty)

    ' Composite Display
    <NonSerialized()> Private m_CpsAboveFanSpeed As New List(Of UnboundConfigurationProperty)
    ''' <summary>
    ''' Both group lists hold the same instances as the single fields above, in file order. They
    ''' split the properties written before and after the fan speed byte, so parsing into a list
    ''' element also updates the matching public property.
    ''' </summary>
    <NonSerialized()> Private m_CpsBelowFanSpeed As New List(Of UnboundConfigurationProperty)

    ' Module type
    <NonSerialized()> Private WithEvents m_ModuleType As New UnboundConfigurationProperty

    Public ReadOnly Property HomePageFlag As UnboundConfigurationProperty
      Get
        Return m_HomePageFlag
      End Get
    End Property

    Public ReadOnly Property DisplayFlag As UnboundConfigurationProperty
      Get
        Return m_DisplayFlag
      End Get
    End Property

    Public ReadOnly Property UseSiTempUnit As UnboundConfigurationProperty
      Get
        Return m_UseSiTempUnit
      End Get
    End Property

    Public ReadOnly Property FanSpeedFlag As UnboundConfigurationProperty
      Get
        Return m_FanSpeedFlag
      End Get
    End Property

    Public ReadOnly Property DefaultFanSpeed As UnboundConfigurationProperty
      Get
        Return m_DefaultFanSpeed
      End Get
    End Property

    Public ReadOnly Property HvacModeFlag1 As UnboundConfigurationProperty
      Get
        Return m_HvacModeFlag1
      End Get
    End Property

    Public ReadOnly Property HvacModeFlag2 As UnboundConfigurationProperty
      Get
        Return m_HvacModeFlag2
      End Get
    End Property

    Public ReadOnly Property WelcomeMessage As UnboundConfigurationProperty
      Get
        Return m_WelcomeMessage
      End Get
    End Property

    ''' <summary>
    ''' The list instance itself is exposed, so callers reach all NumberOfCustomConfig entries by
    ''' index; Units and Descriptions work the same way.
    ''' </summary>
    Public ReadOnly Property NumberOfDecimals As List(Of UnboundConfigurationProperty)
      Get
        Return m_NumberOfDecimals
      End Get
    End Property

    Public ReadOnly Property Units As List(Of UnboundConfigurationProperty)
      Get
        Return m_Units
      End Get
    End Property

    Public ReadOnly Property Descriptions As List(Of UnboundConfigurationProperty)
      Get
        Return m_Descriptions
      End Get
    End Property

    ''' <summary>
    ''' Its ValueChanged event is handled by ModulePropertiesChanged, so a change made outside setup
    ''' rebuilds the output resources.
    ''' </summary>
    Public ReadOnly Property ModuleType As UnboundConfigurationProperty
      Get
        Return m_ModuleType
      End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Reads the smart sensor file from the device and parses it field by field in the same layout
    ''' GetBinarySettings produces. It then derives the module type from the home page flag bits and
    ''' saves.
    ''' </summary>
    Public Overrides Sub ReadConfigurationFromDevice(platform As Platform)

      Dim l_FileTransfer As New FileTransfer()
      Dim l_FieldIndex As Integer

      ' Reads ConfigurationFileSize bytes from offset 0 of the smart sensor file; the parse below
      ' expects Data to start with the first field.
      l_FileTransfer.FileIndex = ResourceFileIndex.SmartSensor
      l_FileTransfer.StartPosition = 0
      l_FileTransfer.ReadBufferLength = ConfigurationFileSize
      CType(platform.Device, LonDevice).ReadFtpFile(l_FileTransfer)

      Try
        Dim l_Buffer() As Byte
        ' l_FieldIndex starts at 0 and advances by each property's current raw length, so the
        ' width of each field comes from the property's existing format rather than from the file.
        For Each l_ConfigProperty In m_CpsAboveFanSpeed
          ReDim l_Buffer(l_ConfigProperty.RawValue.Length - 1)
          Array.Copy(l_FileTransfer.Data, l_FieldIndex, l_Buffer, 0, l_ConfigProperty.RawValue.Length)
          l_ConfigProperty.RawValue = l_Buffer
          l_FieldIndex += l_ConfigProperty.RawValue.Length
        Next

        ' Only the first byte is taken for the fan speed flag, matching what GetBinarySettings
        ' writes.
        ReDim l_Buffer(FanSpeedSizeInBytes - 1)
        Array.Copy(l_FileTransfer.Data, l_FieldIndex, l_Buffer, 0, FanSpeedSizeInBytes)
        m_FanSpeedFlag.RawValue = l_Buffer
        l_FieldIndex += FanSpeedSizeInBytes

        For Each l_ConfigProperty In m_CpsBelowFanSpeed
          ReDim l_Buffer(l_ConfigProperty.RawValue.Length - 1)
          Array.Copy(l_FileTransfer.Data, l_FieldIndex, l_Buffer, 0, l_ConfigProperty.RawValue.Length)
          l_ConfigProperty.RawValue = l_Buffer
          l_FieldIndex += l_ConfigProperty.RawValue.Length
        Next

        Dim l_TempConfigProperty As UnboundConfigurationProperty
        ' Each entry is read as decimals, then unit, then description before the next entry
        ' starts, so the three lists are filled interleaved rather than one list after another.
        For l_Field As Integer = 0 To NumberOfCustomConfig - 1
          l_TempConfigProperty = m_NumberOfDecimals(l_Field)
          ReDim l_Buffer(l_TempConfigProperty.RawValue.Length - 1)
          Array.Copy(l_FileTransfer.Data, l_FieldIndex, l_Buffer, 0, l_TempConfigProperty.RawValue.Length)
          l_TempConfigProperty.RawValue = l_Buffer
          l_FieldIndex += l_TempConfigProperty.RawValue.Length

          l_TempConfigProperty = m_Units(l_Field)
          ReDim l_Buffer(l_TempConfigProperty.RawValue.Length - 1)
          Array.Copy(l_FileTransfer.Data, l_FieldIndex, l_Buffer, 0, l_TempConfigProperty.RawValue.Length)
          l_TempConfigProperty.RawValue = l_Buffer
          l_FieldIndex += l_TempConfigProperty.RawValue.Length

          l_TempConfigProperty = m_Descriptions(l_Field)
          ReDim l_Buffer(l_TempConfigProperty.RawValue.Length - 1)
          ' The description always consumes DescriptionSize bytes from the file, independent of
          ' the raw length used to size the buffer.
          Array.Copy(l_FileTransfer.Data, l_FieldIndex, l_Buffer, 0, DescriptionSize)
          l_TempConfigProperty.RawValue = l_Buffer
          l_FieldIndex += DescriptionSize
        Next

        ' The checks run in this order and each match overwrites the one before, so the last set
        ' icon wins. With both the EcSmartSensor200 and VAV icon bits set, the type ends up
        ' EcSmartSensorVAV; with none set, it keeps its earlier value.
        If m_HomePageFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.EcSmartSensor100SupportedIcon).Value = 1 Then
          m_ModuleType.Value = SmartSensorModuleType.EcSmartSensor100
        End If
        If m_HomePageFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.EcSmartSensor200SupportedIcon).Value = 1 Then
          m_ModuleType.Value = SmartSensorModuleType.EcSmartSensor200
        End If
        If m_HomePageFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.ECSmartSensorFCSupportedIcon).Value = 1 Then
          m_ModuleType.Value = SmartSensorModuleType.EcSmartSensorFC
        End If
        If m_HomePageFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.AutomaticCoolingHeatingChangeoverSensorSupportedIcon).Value = 1 Then
          m_ModuleType.Value = SmartSensorModuleType.EcSmartSensorFCCF
        End If
        If m_HomePageFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.EcSmartSensorVAVSupportedIcon).Value = 1 Then
          m_ModuleType.Value = SmartSensorModuleType.EcSmartSensorVAV
        End If

        ' Runs only when the whole parse succeeded. If an ArgumentOutOfRangeException stops the
        ' parse, properties already assigned keep their new raw values, but the module type checks
        ' and this Save are skipped.
        Save()

      Catch e As ArgumentOutOfRangeException
        ' Ignore the exception in case that there is not enough data in the file
      End Try

    End Sub

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Non-null only between the deserialization constructor and the restore in
    ''' InternalSetupResource; OnResourceUsersInserted sends no content while it is set.
    ''' </summary>
    <NonSerialized()> Private m_SerializedData As System.Runtime.Serialization.SerializationInfo

#End Region

    ''' <summary>
    ''' Called from both constructors, so both creation paths get NumberOfCustomConfig entries in
    ''' each custom list and the same field order in the two group lists.
    ''' </summary>
    Private Sub InitializeObjects()

      For l_Counter As Integer = 0 To NumberOfCustomConfig - 1
        m_NumberOfDecimals.Add(New UnboundConfigurationProperty)
      Next
      For l_Counter As Integer = 0 To NumberOfCustomConfig - 1
        m_Units.Add(New UnboundConfigurationProperty)
      Next
      For l_Counter As Integer = 0 To NumberOfCustomConfig - 1
        m_Descriptions.Add(New UnboundConfigurationProperty)
      Next

      ' The order of these Add calls is the order of the fields in the device file.
      ' ReadConfigurationFromDevice, GetBinarySettings, Save, Cancel and CopyTo all walk the lists
      ' in this order.
      m_CpsAboveFanSpeed.Add(m_HomePageFlag)
      m_CpsAboveFanSpeed.Add(m_DisplayFlag)
      m_CpsAboveFanSpeed.Add(m_UseSiTempUnit)
      m_CpsBelowFanSpeed.Add(m_DefaultFanSpeed)
      m_CpsBelowFanSpeed.Add(m_HvacModeFlag1)
      m_CpsBelowFanSpeed.Add(m_HvacModeFlag2)
      m_CpsBelowFanSpeed.Add(m_WelcomeMessage)
    End Sub

    ''' <summary>
    ''' Sets the Lon format of every property, then either restores the serialized values or, for a
    ''' new resource, applies default settings.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()

      ' Lon formats
      m_ModuleType.ChangeFormat(New TypeFormatInfo(NodeType.Enumeration))
      m_HomePageFlag.ChangeFormat(New TypeFormatInfo("SNVT_state"))
      m_DisplayFlag.ChangeFormat(New TypeFormatInfo("SNVT_state"))
      m_UseSiTempUnit.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
      m_FanSpeedFlag.ChangeFormat(New TypeFormatInfo("SNVT_state"))
      m_DefaultFanSpeed.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
      m_HvacModeFlag1.ChangeFormat(New TypeFormatInfo("SNVT_state"))
      m_HvacModeFlag2.ChangeFormat(New TypeFormatInfo("SNVT_state"))
      ' The welcome message format is looked up with the device's program ID, so
      ' DevicePlatform.Device must be a LonDevice at this point.
      m_WelcomeMessage.ChangeFormat(New TypeFormatInfo("UCPTwelcomeMsg", CType(-1, FileScope), CType(DevicePlatform.Device, LonDevice).ProgramId))

      For Each l_Property In m_NumberOfDecimals
        l_Property.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
      Next
      For Each l_Property In m_Units
        l_Property.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
      Next
      For Each l_Property In m_Descriptions
        l_Property.ChangeFormat(New TypeFormatInfo("SNVT_str_asc"))
      Next

      ' All formats are set above before any raw value is restored below. While m_Loading is true,
      ' ModulePropertiesChanged ignores module type changes, and both branches call
      ' BuildConfiguration themselves.
      m_Loading = True
      ' Deserialize custom extensions
      If m_SerializedData IsNot Nothing Then
        ' Read properties
        ' ---------------
        m_ModuleType.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MTYPE"))
        ' Each key matches the one written in GetObjectData, and each value is a hex string turned
        ' back into raw bytes.
        m_HomePageFlag.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("HPF"))
        m_DisplayFlag.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DF"))
        m_UseSiTempUnit.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("USTU"))
        m_FanSpeedFlag.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("FSF"))
        m_DefaultFanSpeed.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DFS"))
        m_HvacModeFlag1.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("FHM1"))
        m_HvacModeFlag2.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("FHM2"))
        m_WelcomeMessage.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("WM"))
        ' The three custom lists were stored as whole lists and are restored through
        ' NeuronChipSerializer into the lists created by InitializeObjects.
        NeuronChipSerializer.Deserialize(m_NumberOfDecimals, m_SerializedData.GetString("NOD"))
        NeuronChipSerializer.Deserialize(m_Units, m_SerializedData.GetString("Un"))
        NeuronChipSerializer.Deserialize(m_Descriptions, m_SerializedData.GetString("Des"))

        ' Cleared before BuildConfiguration, so the stored state is applied only once and
        ' OnResourceUsersInserted sends content to users added later.
        m_SerializedData = Nothing

        ' Compile the configuration
        BuildConfiguration(True)
        ' BuildConfiguration(True) above binds already related output resources by type without
        ' creating or deleting any. This Save then commits the restored values and reconciles the
        ' outputs by name through AcquireResources.
        Save()

      ElseIf IsNew Then
        ' Standard Configuration

        ' Module type
        ModuleType.Value = SmartSensorModuleType.EcSmartSensor200

        ' Icons and displays
        HomePageFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.HomepageSmartSensorSupported).Value = 1
        ' These bits are set before BuildConfiguration(False), which builds the EcSmartSensor200
        ' output list and creates its output resources. The GetSmartSensorOutputResource calls
        ' below depend on those resources existing.
        DisplayFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.DisplaySmartSensorSupported).Value = 1

        ' Recompile the configuration
        BuildConfiguration(False)

        ' And then set some additional properties
        HomePageFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.DisplayHvacModeIcon).Value = 1

        ' Measurement system
        m_UseSiTempUnit.Value = IIf(ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric, 1, 0)

        ' set default setpoint node
        Dim tempOutputRes As NeuronChipSmartSensorOutputResource = GetSmartSensorOutputResource(SmartSensorOutputType.Temp)

        ' set default setpoint input config
        tempOutputRes.ComInputConfig.RootFieldNode.Nodes(ComInputConfiguration.SetpointNumberOfReferences).Value = 1
        tempOutputRes.ComInputConfig.RootFieldNode.Nodes(ComInputConfiguration.SetpointOriginRelative).Value = 1
        tempOutputRes.ComInputConfig.RootFieldNode.Nodes(ComInputConfiguration.SetpointType).Value = 1

        Dim SPRes As NeuronChipSmartSensorOutputResource = GetSmartSensorOutputResource(SmartSensorOutputType.Setpoint)


        ' The Setpoint output's ComInputConfig is addressed with ComSetpointConfiguration indices
        ' rather than ComInputConfiguration, with a minimum of 20 and a maximum of 24.
        SPRes.ComInputConfig.RootFieldNode.Nodes(ComSetpointConfiguration.SnvtId).Value = 1
        SPRes.ComInputConfig.RootFieldNode.Nodes(ComSetpointConfiguration.IndexOfConfigProperty).Value = 2
        SPRes.ComInputConfig.RootFieldNode.Nodes(ComSetpointConfiguration.MinSetpointCps).Value = 20
        SPRes.ComInputConfig.RootFieldNode.Nodes(ComSetpointConfiguration.MaxSetpointCps).Value = 24
        SPRes.ComInputConfig.RootFieldNode.Nodes(ComSetpointConfiguration.SelfDocEnabled).Value = 0

        ' set default com. input for fan speed
        Dim fanSpeedRes As NeuronChipSmartSensorOutputResource = GetSmartSensorOutputResource(SmartSensorOutputType.FanSpeed)

        ' input config
        fanSpeedRes.ComInputConfig.RootFieldNode.Nodes(ComInputConfiguration.SetpointNumberOfReferences).Value = 1
        fanSpeedRes.ComInputConfig.RootFieldNode.Nodes(ComInputConfiguration.SetpointOriginRelative).Value = 3

        ' fan speed
        FanSpeedFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.FanSpeedOnOffConnectedOnly).Value = 1
        FanSpeedFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.FanSpeedVariableConnectedOnly).Value = 1
        FanSpeedFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.EnableSpeedButton).Value = 1

        ' set default hvac mode node
        Dim hvacModeRes As NeuronChipSmartSensorOutputResource = GetSmartSensorOutputResource(SmartSensorOutputType.HvacMode)

        ' set default hvac mode input config
        hvacModeRes.ComInputConfig.RootFieldNode.Nodes(ComInputConfiguration.SetpointNumberOfReferences).Value = 1
        ' FanSpeed and HvacMode get one reference each, like Temp, but their relative origin
        ' values are 3 and 6 instead of 1.
        hvacModeRes.ComInputConfig.RootFieldNode.Nodes(ComInputConfiguration.SetpointOriginRelative).Value = 6

        ' Display flag 1 config
        HvacModeFlag1.RootFieldNode.Nodes(ConfigurationFileBitCodes.BlockFlag15).Value = 1
        HvacModeFlag1.RootFieldNode.Nodes(ConfigurationFileBitCodes.BlockFlag14).Value = 1
        HvacModeFlag1.RootFieldNode.Nodes(ConfigurationFileBitCodes.EnableHvacModeButton).Value = 1

        ' Commits the defaults. AcquireResources inside Save also re-checks the output resources
        ' against the current list.
        Save()

      End If

      ' Cleared only after both branches, so later module type changes rebuild the outputs through
      ' ModulePropertiesChanged.
      m_Loading = False
    End Sub

    ''' <summary>
    ''' Builds the bytes written to the device's smart sensor file, in the order
    ''' ReadConfigurationFromDevice parses them: the three properties above the fan speed byte, one
    ''' fan speed byte, the four below it, then the eight decimals, unit and description entries.
    ''' </summary>
    Public Function GetBinarySettings(platform As Platform) As Byte()

      Dim l_MemoryStream = New List(Of Byte)
      Dim l_Buffer As Byte()

      For Each l_ConfigProperty In m_CpsAboveFanSpeed
        l_MemoryStream.AddRange(l_ConfigProperty.RawValue)
      Next

      ' Only the first FanSpeedSizeInBytes bytes of the flag's raw value go into the output.
      ReDim l_Buffer(FanSpeedSizeInBytes - 1)
      Array.Copy(m_FanSpeedFlag.RawValue, 0, l_Buffer, 0, FanSpeedSizeInBytes)
      l_MemoryStream.AddRange(l_Buffer)

      For Each l_ConfigProperty In m_CpsBelowFanSpeed
        l_MemoryStream.AddRange(l_ConfigProperty.RawValue)
      Next

      ReDim l_Buffer(DescriptionSize - 1)
      ' Entries 0 to 2 are overwritten with fixed values before they are written, so anything
      ' stored there is replaced on every call; entries 3 to 7 are written as stored. Each fixed
      ' description is exactly DescriptionSize characters long.
      For l_Field As Integer = 0 To NumberOfCustomConfig - 1
        If l_Field = 0 Then
          m_NumberOfDecimals(0).Value = 0
          m_Units(0).Value = 18
          m_Descriptions(0).Value = "FanSpeed"
        ElseIf l_Field = 1 Then
          m_NumberOfDecimals(1).Value = 0
          m_Units(1).Value = 17
          m_Descriptions(1).Value = "OccState"
        ElseIf l_Field = 2 Then
          m_NumberOfDecimals(2).Value = 0
          m_Units(2).Value = 19
          m_Descriptions(2).Value = "HVACmode"
        End If
        l_MemoryStream.AddRange(m_NumberOfDecimals(l_Field).RawValue)
        l_MemoryStream.AddRange(m_Units(l_Field).RawValue)
        ' Exactly DescriptionSize bytes are taken, and zero bytes become 32, the ASCII space. For
        ' example, bytes T, e, m, p, 0, 0, 0, 0 are written as Temp followed by four spaces.
        ' l_Buffer is reused across entries but fully overwritten each time.
        Array.Copy(m_Descriptions(l_Field).RawValue, 0, l_Buffer, 0, DescriptionSize)
        For l_Char As Integer = 0 To DescriptionSize - 1
          If l_Buffer(l_Char) = 0 Then l_Buffer(l_Char) = 32
        Next
        l_MemoryStream.AddRange(l_Buffer)
      Next

      Return l_MemoryStream.ToArray

    End Function

    ''' <summary>
    ''' Stores each single property as a hex string of its raw bytes, and each custom list through
    ''' NeuronChipSerializer.Serialize, under the keys InternalSetupResource reads back. Renaming a
    ''' key on either side makes SerializationInfo.GetString fail for data stored earlier.
    ''' </summary>
    Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
      MyBase.GetObjectData(info, context)

      info.AddValue("MTYPE", NeuronChipSerializer.ConvertByteArrayToHexString(m_ModuleType.RawValue))
      info.AddValue("HPF", NeuronChipSerializer.ConvertByteArrayToHexString(m_HomePageFlag.RawValue))
      info.AddValue("DF", NeuronChipSerializer.ConvertByteArrayToHexString(m_DisplayFlag.RawValue))
      info.AddValue("USTU", NeuronChipSerializer.ConvertByteArrayToHexString(m_UseSiTempUnit.RawValue))
      info.AddValue("FSF", NeuronChipSerializer.ConvertByteArrayToHexString(m_FanSpeedFlag.RawValue))
      info.AddValue("DFS", NeuronChipSerializer.ConvertByteArrayToHexString(m_DefaultFanSpeed.RawValue))
      info.AddValue("FHM1", NeuronChipSerializer.ConvertByteArrayToHexString(m_HvacModeFlag1.RawValue))
      info.AddValue("FHM2", NeuronChipSerializer.ConvertByteArrayToHexString(m_HvacModeFlag2.RawValue))
      info.AddValue("WM", NeuronChipSerializer.ConvertByteArrayToHexString(m_WelcomeMessage.RawValue))
      info.AddValue("NOD", NeuronChipSerializer.Serialize(m_NumberOfDecimals))
      info.AddValue("Un", NeuronChipSerializer.Serialize(m_Units))
      info.AddValue("Des", NeuronChipSerializer.Serialize(m_Descriptions))

    End Sub

    ''' <summary>
    ''' Commits each property in the order set by InitializeObjects. It then reconciles the owned
    ''' output resources with the current output list through AcquireResources and saves the
    ''' relations.
    ''' </summary>
    Public Overrides Sub Save()

      ' Save all properties here    
      m_ModuleType.Save()

      For Each cp In m_CpsAboveFanSpeed
        cp.Save()
      Next
      m_FanSpeedFlag.Save()
      For Each cp In m_CpsBelowFanSpeed
        cp.Save()
      Next

      For Each cp In m_NumberOfDecimals
        cp.Save()
      Next
      For Each cp In m_Units
        cp.Save()
      Next
      For Each cp In m_Descriptions
        cp.Save()
      Next
      m_FanSpeedFlag.Save()

      ' Save Resources
      AcquireResources()

      ' Save relationships
      SaveRelations()

    End Sub


    ''' <summary>
    ''' Reverts every property in the same order Save commits them, then reverts relation changes
    ''' through CancelRelations.
    ''' </summary>
    Public Overrides Sub Cancel()
      m_ModuleType.Cancel()
      For Each cp In m_CpsAboveFanSpeed
        cp.Cancel()
      Next
      m_FanSpeedFlag.Cancel()
      For Each cp In m_CpsBelowFanSpeed
        cp.Cancel()
      Next

      For Each cp In m_NumberOfDecimals
        cp.Cancel()
      Next
      For Each cp In m_Units
        cp.Cancel()
      Next
      For Each cp In m_Descriptions
        cp.Cancel()
      Next
      m_FanSpeedFlag.Cancel()

      ' Cancel any changes to relations as well
      CancelRelations()
    End Sub

    ''' <summary>
    ''' Does nothing while the device is offline. The com input configuration is written before the
    ''' smart sensor file, and the resource version is set only after the file write.
    ''' </summary>
    Protected Overrides Sub InternalConfigureDevice(platform As Platform)
      If platform.DeviceIsOnline Then

        ' First, write the com. inputs configuration
        NeuronChipComInputConfigurator.WriteComInputsConfiguration(ResourceManager, platform)

        ' Then, write the resource
        Dim File As New Braretix.Network.Data.Lon.FileTransfer
        ' The whole file is written from position 0 with the bytes from GetBinarySettings, which
        ' also resets custom entries 0 to 2 to their fixed values.
        File.Data = GetBinarySettings(platform)
        File.FileIndex = ResourceFileIndex.SmartSensor
        File.StartPosition = 0

        CType(platform.Device, LonDevice).WriteFtpFile(File)

        ' set the version of the resource
        ResourceVersionManager.SetResourceVersion(Me, platform)

      End If

    End Sub

#Region "Communication between Resources and SmartSensors"

    ''' <summary>
    ''' Calls AcquireResources first so the outputs are bound. It returns True when either the Temp
    ''' or the Setpoint output's com input measurement system differs from the given one. For
    ''' example, Temp metric and Setpoint imperial with metric passed in gives True. VB's Or
    ''' evaluates both lookups.
    ''' </summary>
    Public Function MeasurementSystemChanged(ByVal measurementSystem As MeasurementSystem) As Boolean
      AcquireResources()

      ' since input measurement system is shared between setpoint and output, both values should be equal
      If GetSmartSensorOutputResource(SmartSensorOutputType.Temp).ComInputConfig.RootFieldNode.Nodes(ComInputConfiguration.MeasurementSystem).Value <> measurementSystem _
        Or GetSmartSensorOutputResource(SmartSensorOutputType.Setpoint).ComInputConfig.RootFieldNode.Nodes(ComInputConfiguration.MeasurementSystem).Value <> measurementSystem Then
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Sends the current output list to a newly attached SmartSensorModule and copies this
    ''' resource's block format to it. While serialized data is still pending, setup has not built
    ''' the list yet, so nothing is sent.
    ''' </summary>
    Protected Overrides Sub OnResourceUsersInserted(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of ResourceUserInfo))
      MyBase.OnResourceUsersInserted(sender, e)

      If m_SerializedData Is Nothing Then
        Dim user = e.Element
        If TypeOf user.User Is SmartSensorModule Then
          ' User has just been associated, copy the content immediately
          CType(user.User, SmartSensorModule).BuildContent(m_CurrentOutputConfiguration)
          CopyBlockFormat(CType(user.User, Block))
        End If
      End If

    End Sub

#End Region

    ''' <summary>
    ''' The three overloads look up an owned output resource by resource index, by output type or by
    ''' name. Each returns the first match among the relations, or Nothing when none matches.
    ''' </summary>
    Public Function GetSmartSensorOutputResource(index As Integer) As NeuronChipSmartSensorOutputResource
      For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(NeuronChipSmartSensorOutputResource))
        If rel.ToResource.Index = index Then
          Return CType(rel.ToResource, NeuronChipSmartSensorOutputResource)
        End If
      Next

      Return Nothing
    End Function

    Public Function GetSmartSensorOutputResource([type] As SmartSensorOutputType) As NeuronChipSmartSensorOutputResource
      For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(NeuronChipSmartSensorOutputResource))
        If CType(rel.ToResource, NeuronChipSmartSensorOutputResource).OutputType = [type] Then
          Return CType(rel.ToResource, NeuronChipSmartSensorOutputResource)
        End If
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Output names are set from OutputName in AcquireResources, and this by-name lookup is what
    ''' AcquireResources uses to reuse existing outputs.
    ''' </summary>
    Public Function GetSmartSensorOutputResource(name As String) As NeuronChipSmartSensorOutputResource
      For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(NeuronChipSmartSensorOutputResource))
        If rel.ToResource.Name = name Then
          Return CType(rel.ToResource, NeuronChipSmartSensorOutputResource)
        End If
      Next

      Return Nothing
    End Function

#Region "Configuration"

    ''' <summary>
    ''' The output list for the current module type, rebuilt by BuildConfiguration. The same list
    ''' instance is passed to every SmartSensorModule user through BuildContent.
    ''' </summary>
    <NonSerialized()> Private m_CurrentOutputConfiguration As New List(Of SmartSensorOutputInfo)
    ''' <summary>
    ''' True only inside InternalSetupResource; it suppresses rebuilds from module type changes.
    ''' </summary>
    <NonSerialized()> Private m_Loading As Boolean

    ''' <summary>
    ''' Rebuilds the output list from the module type, binds output resources to it and sends it to
    ''' the blocks. With True, existing related outputs are only matched by type. With False,
    ''' AcquireResources matches them by name, deletes unneeded ones and creates missing ones.
    ''' </summary>
    Private Sub BuildConfiguration(acquireResourcesFromSubResources As Boolean)
      Dim tempOutput As SmartSensorOutputInfo = Nothing

      ' Clear the current config
      m_CurrentOutputConfiguration.Clear()

      ' Rebuild the new configuration

      ' Setpoint Outputs
      tempOutput = New SmartSensorOutputInfo(SmartSensorOutputType.Temp.ToString, SmartSensorOutputType.Temp)
      m_CurrentOutputConfiguration.Add(tempOutput)
      m_CurrentOutputConfiguration.Add(New SmartSensorOutputInfo(SmartSensorOutputType.Setpoint.ToString, SmartSensorOutputType.Setpoint))
      ' EcSmartSensor200 gives Temp, Setpoint, FanSpeed, HvacMode and Override. EcSmartSensorFC
      ' and EcSmartSensorFCCF give Temp, Setpoint, FanSpeed and Override. Any other type, such as
      ' EcSmartSensorVAV, gives Temp, Setpoint and Override.
      Select Case ModuleType.Value
        Case SmartSensorModuleType.EcSmartSensor200,
             SmartSensorModuleType.EcSmartSensorFC,
             SmartSensorModuleType.EcSmartSensorFCCF
          m_CurrentOutputConfiguration.Add(New SmartSensorOutputInfo(SmartSensorOutputType.FanSpeed.ToString, SmartSensorOutputType.FanSpeed))
      End Select
      If ModuleType.Value = SmartSensorModuleType.EcSmartSensor200 Then
        m_CurrentOutputConfiguration.Add(New SmartSensorOutputInfo(SmartSensorOutputType.HvacMode.ToString, SmartSensorOutputType.HvacMode))
      End If
      Dim overrideOutput As New SmartSensorOutputInfo(SmartSensorOutputType.Override.ToString, SmartSensorOutputType.Override)
      ' Override is always added last and is linked to the Temp output created above.
      overrideOutput.LinkedOutput = tempOutput
      m_CurrentOutputConfiguration.Add(overrideOutput)

      If acquireResourcesFromSubResources Then
        Me.AcquireResourcesFromSubResources()
      Else
        AcquireResources()
      End If

      ' During an update the send is deferred: the flag is set, and EndUpdate sends the list once,
      ' so several rebuilds within one update reach the blocks only at the end.
      If Not InUpdate Then
        ' Recompile the output config to all users of the resource 
        SendConfigurationToBlocks()
      Else
        m_HasChangedDuringUpdate = True
      End If

    End Sub

    ''' <summary>
    ''' Only users that are SmartSensorModule blocks receive the list; other users are skipped.
    ''' </summary>
    Private Sub SendConfigurationToBlocks()
      For Each resourceUser As ResourceUserInfo In ResourceUsers
        If TypeOf resourceUser.User Is SmartSensorModule Then
          ' Re send the configuration to the block
          CType(resourceUser.User, SmartSensorModule).BuildContent(m_CurrentOutputConfiguration)
        End If
      Next
    End Sub


    ''' <summary>
    ''' Reconciles owned output resources with m_CurrentOutputConfiguration by name, and does
    ''' nothing without a ResourceManager. For example, switching from EcSmartSensor200 to
    ''' EcSmartSensorVAV leaves the FanSpeed and HvacMode resources unmatched, so they are deleted,
    ''' while outputs still in the list keep their existing resources.
    ''' </summary>
    Private Sub AcquireResources()

      If ResourceManager IsNot Nothing Then

        ' Every owned output starts as a deletion candidate, and each one matched by name below is
        ' taken off the list.
        Dim deletableRes As New List(Of NeuronChipSmartSensorOutputResource)
        Dim temp As NeuronChipSmartSensorOutputResource
        For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(NeuronChipSmartSensorOutputResource))
          deletableRes.Add(CType(rel.ToResource, NeuronChipSmartSensorOutputResource))
        Next
        For Each cso As SmartSensorOutputInfo In m_CurrentOutputConfiguration
          If cso.RequiresResource Then
            temp = GetSmartSensorOutputResource(cso.OutputName)
            If temp IsNot Nothing Then
              cso.Resource = temp
              deletableRes.Remove(temp)
            End If
          End If
        Next
        ' delete unused resources
        For Each res As NeuronChipSmartSensorOutputResource In deletableRes
          res.Delete()
        Next

        For Each cso As SmartSensorOutputInfo In m_CurrentOutputConfiguration
          If cso.RequiresResource AndAlso cso.Resource Is Nothing Then
            ' A new output takes the first free output resource index, is active only when this
            ' resource already has users, and is owned through a SingleOwnership relation. Its
            ' name and output type are set here so that later by-name lookups find it.
            cso.Resource = CType(ResourceManager.CreateInactiveResource(GetType(NeuronChipSmartSensorOutputResource),
                                                      ResourceManager.GetFirstResourceIndex(GetType(NeuronChipSmartSensorOutputResource), True)), NeuronChipSmartSensorOutputResource)
            cso.Resource.Active = (ResourceUsers.Count > 0)
            ResourceManager.AddRelation(Me, cso.Resource, ResourceRelationshipType.SingleOwnership)
            ' set name
            cso.Resource.Name = cso.OutputName
            ' set output type
            cso.Resource.OutputType = cso.OutputType
          End If
        Next
      End If

    End Sub

    ''' <summary>
    ''' Used after deserialization. It binds each required output to an already related output
    ''' resource of the same type, without creating, deleting or renaming any.
    ''' </summary>
    Private Sub AcquireResourcesFromSubResources()

      Dim acquiredOutputs As New List(Of SmartSensorOutputInfo)
      For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(NeuronChipSmartSensorOutputResource))
        For Each cso As SmartSensorOutputInfo In m_CurrentOutputConfiguration
          If cso.RequiresResource AndAlso Not acquiredOutputs.Contains(cso) AndAlso cso.OutputType = CType(rel.ToResource, NeuronChipSmartSensorOutputResource).OutputType Then
            cso.Resource = CType(rel.ToResource, NeuronChipSmartSensorOutputResource)
          End If
        Next
      Next

    End Sub


    ''' <summary>
    ''' Adds to the base checks a warning-severity InvalidConfigurationException when the
    ''' DisplayPage1 bit of the display flag is set.
    ''' </summary>
    Public Overrides Sub ValidateConfiguration(platform As Platform)
      MyBase.ValidateConfiguration(platform)

      If DisplayFlag.RootFieldNode.Nodes(ConfigurationFileBitCodes.DisplayPage1).Value = 1 Then
        Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipSmartSensorModuleResource_ValidateConfiguration_InvalidDisplay, Nothing, ErrorSeverity.Warning)
      End If

    End Sub

    ''' <summary>
    ''' Set by BuildConfiguration while InUpdate is true; EndUpdate sends the pending list and
    ''' clears the flag.
    ''' </summary>
    <NonSerialized()> Private m_HasChangedDuringUpdate As Boolean

#End Region

    ''' <summary>
    ''' Before the base delete, each user gets an empty output list and releases this resource. The
    ''' loop runs from the last user to the first, which keeps the remaining indices valid if a
    ''' release removes the user from ResourceUsers.
    ''' </summary>
    Public Overrides Sub Delete()
      For i = ResourceUsers.Count - 1 To 0 Step -1
        CType(ResourceUsers(i).User, SmartSensorModule).BuildContent(New List(Of SmartSensorOutputInfo))
        CType(ResourceUsers(i).User, SmartSensorModule).IndexProperty.ReleaseResource()
      Next

      MyBase.Delete()
    End Sub

    ''' <summary>
    ''' Rebuilds the output list and reconciles the output resources whenever the module type
    ''' changes outside InternalSetupResource.
    ''' </summary>
    Private Sub ModulePropertiesChanged(sender As Object, e As EventArgs) Handles m_ModuleType.ValueChanged
      If Not m_Loading Then
        BuildConfiguration(False)
      End If
    End Sub

    ''' <summary>
    ''' Sends a configuration deferred during the update once the base EndUpdate has run, and always
    ''' clears the flag.
    ''' </summary>
    Public Overrides Sub EndUpdate()
      MyBase.EndUpdate()

      If m_HasChangedDuringUpdate Then
        SendConfigurationToBlocks()
      End If
      m_HasChangedDuringUpdate = False
    End Sub

    ''' <summary>
    ''' When this resource is renamed, each resource it is the source of gets a Name notification
    ''' whose old and new values are both its own current name.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
      MyBase.OnPropertyChanged(e)

      If e.PropertyName = "Name" Then
        ' The name has changed, notify all its outgoing resources that their name has changed
        For Each rel In GetRelationsAsSource()
          rel.ToResource.NotifyPropertyChanged(New PropertyChangedEventArgs(rel.ToResource, "Name", rel.ToResource.Name, rel.ToResource.Name))
        Next
      End If

    End Sub

    ''' <summary>
    ''' Copy the properties from this to the other configuration resource
    ''' </summary>
    ''' <param name="resource">The resource to copy to</param>
    Public Overrides Sub CopyTo(resource As ConfigurableResource)
      ' Copying only happens into another smart sensor module resource; other targets are ignored.
      ' Lists are copied by position, relying on both sides having the entries created by
      ' InitializeObjects.
      Dim targetResource As NeuronChipSmartSensorModuleResource = TryCast(resource, NeuronChipSmartSensorModuleResource)
      If targetResource IsNot Nothing Then
        For i = 0 To m_Descriptions.Count - 1
          m_Descriptions(i).CopyTo(targetResource.m_Descriptions(i))
        Next
        For i = 0 To m_NumberOfDecimals.Count - 1
          m_NumberOfDecimals(i).CopyTo(targetResource.m_NumberOfDecimals(i))
        Next
        For i = 0 To m_Units.Count - 1
          m_Units(i).CopyTo(targetResource.m_Units(i))
        Next
        m_FanSpeedFlag.CopyTo(targetResource.m_FanSpeedFlag)
        m_ModuleType.CopyTo(targetResource.m_ModuleType)
        For i = 0 To m_CpsAboveFanSpeed.Count - 1
          m_CpsAboveFanSpeed(i).CopyTo(targetResource.m_CpsAboveFanSpeed(i))
        Next
        For i = 0 To m_CpsBelowFanSpeed.Count - 1
          m_CpsBelowFanSpeed(i).CopyTo(targetResource.m_CpsBelowFanSpeed(i))
        Next
        ' The target is saved and its output list rebuilt from the copied module type before
        ' outputs are copied, so its set of output resources matches that type when they are
        ' paired below.
        targetResource.Save()
        targetResource.BuildConfiguration(False)

        ' temp. control outputs
        Dim targetRel As List(Of ResourceRelationship) = targetResource.GetRelationsAsSource(GetType(NeuronChipSmartSensorOutputResource))
        ' Output resources are paired by output type; a target output with no source output of the
        ' same type is left as it is.
        For i = 0 To targetRel.Count - 1
          Dim sourceOutput As NeuronChipSmartSensorOutputResource = GetSmartSensorOutputResource(CType(targetRel(i).ToResource, NeuronChipSmartSensorOutputResource).OutputType)
          If sourceOutput IsNot Nothing Then
            sourceOutput.CopyTo(CType(targetRel(i).ToResource, ConfigurableResource))
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Matching is by name, and output resources are named after their output type in
    ''' AcquireResources. For example, a port named Setpoint updates the Setpoint output's format.
    ''' </summary>
    Protected Overrides Sub OnResourceUserPortFormatChanged(e As PortFormatChangedEventArgs)
      ' when the AO is no longer virtual, this resource format needs to be updated to keep the setpoint ports in sync
      ' with the setpoint ports of the smart sensor module resource.  
      For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(NeuronChipSmartSensorOutputResource))
        If rel.ToResource.Name = e.Port.Name Then
          rel.ToResource.ResourceFormat = e.NewFormat
        End If
      Next
    End Sub

  End Class
End Namespace
