' Models one Neuron Chip network variable input as a configurable resource. It holds a one-byte
' mode property, a max receive time property, and the variable's type and format. Reading from the
' device pulls this input's slot out of a device file, then refreshes type, format and max receive
' time from the bound network variable. Configuring the device pushes them back the other way.
' Serialized state is kept as hex strings and names; the deserialization constructor only stores
' it, and InternalSetupResource applies it once the property formats exist.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime

Namespace Configuration.NeuronChip
    <Serializable(), System.ComponentModel.Description("Network Variable Input")>
    <IncludeInStatistics(True)>
    <LegacyTypeSupported(ResourceType.NetworkVariableInput)>
    Public Class NeuronChipNetworkVariableInput
        Inherits ConfigurableResource
        Implements INetworkVariableChangeableType, IValueHolder

#Region "Public Fields"
        ''' <summary>
        ''' Bytes per input in the device configuration file; every slot offset is ConfigurationSize
        ''' * Index, so Index 4 starts at byte 12.
        ''' </summary>
        Public Const ConfigurationSize As Integer = 3
#End Region

#Region "Member variables"
        ''' <summary>
        ''' These fields are NonSerialized because GetObjectData writes their contents by hand as
        ''' strings.
        ''' </summary>
        <NonSerialized()> Private m_Mode As New UnboundConfigurationProperty
        <NonSerialized()> Private m_MaxReceiveTime As New UnboundConfigurationProperty
        <NonSerialized()> Private m_NvType As TypeFormatInfo
        <NonSerialized()> Private m_Format As TypeFormatInfo
        ''' <summary>
        ''' Held from the deserialization constructor until InternalSetupResource consumes it and
        ''' sets it back to Nothing, so any later setup is not treated as a restore.
        ''' </summary>
        <NonSerialized()> Private m_SerializedData As System.Runtime.Serialization.SerializationInfo
#End Region


#Region "Properties"
        Public ReadOnly Property Mode As UnboundConfigurationProperty
            Get
                Return Me.m_Mode
            End Get
        End Property

        Public ReadOnly Property MaxReceiveTime As UnboundConfigurationProperty
            Get
                Return Me.m_MaxReceiveTime
            End Get
        End Property

        Public Property NvType As TypeFormatInfo Implements INetworkVariableChangeableType.NvType
            Get
                Return Me.m_NvType
            End Get
            Set(Value As TypeFormatInfo)
                ' The event args are built before assignment so they carry the previous value.
                Dim e = New PropertyChangedEventArgs(Me, "NvType", Me.m_NvType, Value)
                Me.m_NvType = Value
                OnPropertyChanged(e)
            End Set
        End Property

        Public Property Format As TypeFormatInfo Implements INetworkVariableChangeableType.Format
            Get
                Return Me.m_Format
            End Get
            Set(value As TypeFormatInfo)
                Dim e = New PropertyChangedEventArgs(Me, "Format", Me.m_Format, value)
                Me.m_Format = value

                ' With no platform attached, only the local field and ResourceFormat change;
                ' otherwise the platform's network variable at Index is reformatted too.
                If Me.DevicePlatform IsNot Nothing Then
                    CType(Me.DevicePlatform, Platforms.NeuronChip.NeuronChipPlatform).GetNetworkVariable(Me.Index).ChangeFormat(Me.m_Format)
                End If

                ' Non-structure roots get a display format: enum roots map to the DRF enumeration
                ' manager's matching enumeration, and other scalars are wrapped in a DrfFormat
                ' with AutoSelect off. Structures and a Nothing format clear ResourceFormat.
                If Me.m_Format IsNot Nothing AndAlso Me.m_Format.TypeRootNode.IsStructure = False Then
                    If TypeOf (Me.m_Format.TypeRootNode) Is Drf.EnumTreeNode Then
                        Dim enumFormat As New EnumFormat()
                        enumFormat.ManagerKey = CustomEnumerations.Lon.DrfEnumerationManager.Instance.ManagerKey
                        enumFormat.EnumerationKey = CustomEnumerations.Lon.DrfEnumerationManager.Instance.GetEnumeration(CType(Me.m_Format.TypeRootNode, Drf.EnumTreeNode).Enumeration).Key
                        Me.ResourceFormat = enumFormat
                    Else
                        Dim drfFormat As New DrfFormat(Me.m_Format)
                        drfFormat.AutoSelect = False
                        Me.ResourceFormat = drfFormat
                    End If
                Else
                    ResourceFormat = Nothing
                End If

                OnPropertyChanged(e)
            End Set
        End Property

#End Region

#Region "Constructors"
        Public Sub New(index As Integer)
            MyBase.New(index)
            Me.InitializeObjects()
        End Sub

        ''' <summary>
        ''' The restored values cannot be applied yet, because the mode and max receive time formats
        ''' are only set in InternalSetupResource, so the info is kept.
        ''' </summary>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo,
        context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitializeObjects()
            Me.m_SerializedData = info
        End Sub
#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Reads this input's slot from the device file; for Index 2 that is 3 bytes starting at
        ''' byte 6. A failure is logged and rethrown, so the success message is only logged after a
        ''' completed read.
        ''' </summary>
        Public Overrides Sub ReadConfigurationFromDevice(platform As Platforms.Platform)
            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipNetworkVariableInput_ReadConfigurationFromDevice_Reading)
            Try
                Dim transfer As New Network.Data.Lon.FileTransfer
                transfer.FileIndex = 9
                transfer.StartPosition = ConfigurationSize * Me.Index
                transfer.ReadBufferLength = ConfigurationSize
                CType(platform.Device, Network.Data.Lon.LonDevice).ReadFtpFile(transfer)
                Me.ReadConfigurationFromDevice(platform, transfer.Data)
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipNetworkVariableInput_ReadConfigurationFromDevice_ReadFailed)
                Throw
            End Try

            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipNetworkVariableInput_ReadConfigurationFromDevice_ReadSucceeded)
        End Sub

        Public Overloads Sub ReadConfigurationFromDevice(platform As Platforms.Platform, configuration As Byte())
            ' Only the first Mode.RawValue.Length bytes of the slot are used. The configuration
            ' array must be at least that long, or Array.Copy throws.
            Dim rawValue(Me.m_Mode.RawValue.Length - 1) As Byte
            Array.Copy(configuration, 0, rawValue, 0, Me.m_Mode.RawValue.Length)
            Me.m_Mode.RawValue = rawValue

            ' Type and format are refreshed from the bound variable before the max receive time
            ' property is read from it.
            RefreshTypeFromVariable(platform)


            ' Rafraichit la config depuis le device
            Dim tp As IConfigurationProperty = CType(CType(CType(platform, Platforms.NeuronChip.NeuronChipPlatform).GetNetworkVariable(Me.Index, False), Network.Data.Lon.ILonObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 48), False), IConfigurationProperty)
            ' Refresh runs before RawValue is copied, so the bytes taken come from the refreshed
            ' object.
            CType(tp, ILonDataObject).Refresh()

            CType(Me.m_MaxReceiveTime, Network.Data.Lon.ConfigurationProperty).RawValue = CType(tp, ILonDataObject).RawValue
            ' Commits the new raw values of both configuration properties, so a later Cancel
            ' reverts to these rather than to older values.
            Save()
        End Sub


        ''' <summary>
        ''' The bound variable's format is reset to the SI or US default only when its type differs
        ''' from the stored NvType; otherwise its current format is kept. Both values then go
        ''' through the setters, so change events fire and ResourceFormat is rebuilt.
        ''' </summary>
        Public Sub RefreshTypeFromVariable(platform As Platforms.Platform)
            Dim bound As Network.Data.Lon.INetworkVariable = CType(platform, Platforms.NeuronChip.NeuronChipPlatform).GetNetworkVariable(Me.Index)
            bound.RefreshType()
            If Me.NvType <> bound.Type Then
                If Me.ResourceManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
                    CType(bound, Network.Data.Lon.DataEntity).Format.ChangeToDefaultSI()
                Else
                    CType(bound, Network.Data.Lon.DataEntity).Format.ChangeToDefaultUS()
                End If
            End If
            Me.NvType = bound.Type
            Me.Format = (CType(bound, Network.Data.Lon.DataEntity)).Format
        End Sub


#End Region

#Region " Protected Methods "

        Private Sub InitializeObjects()
        End Sub

        Protected Overrides Sub InternalSetupResource()
            ' Formats are assigned before any raw value is loaded, so the restored bytes are held
            ' under the right type.
            Me.m_Mode.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))
            Me.m_MaxReceiveTime.ChangeFormat(New TypeFormatInfo("SCPTmaxRcvTime"))
            ' There are three cases: restore from serialized data, give defaults to a new
            ' resource, or leave everything as is.
            If m_SerializedData IsNot Nothing Then
                Me.m_Mode.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Mode"))
                Me.m_MaxReceiveTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Max"))
                Dim netvarType As String = m_SerializedData.GetString("Type")
                ' GetObjectData writes an empty string for a Nothing type or format, so an empty
                ' entry leaves the field Nothing.
                If Not String.IsNullOrEmpty(netvarType) Then
                    ' The type goes straight into the field with no event, while Format below uses
                    ' its setter, which also updates the platform variable and ResourceFormat.
                    Me.m_NvType = New TypeFormatInfo(netvarType)
                End If
                Dim format As String = m_SerializedData.GetString("Format")
                If Not String.IsNullOrEmpty(format) Then
                    Me.Format = New TypeFormatInfo(format)
                End If
                Me.m_SerializedData = Nothing
                Save()
            Else
                If IsNew Then
                    ' A new input starts with max receive time 0, and its type and format come
                    ' from the bound variable's default units.
                    Me.m_MaxReceiveTime.Value = 0
                    SetResourceFormat()
                    Save()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the bytes InternalConfigureDevice writes into this input's file slot, consisting
        ''' of the Mode raw value alone.
        ''' </summary>
        Public Function GetBinarySettings(ByVal platform As Platforms.Platform) As Byte()
            Dim bytes As New List(Of Byte)
            bytes.AddRange(Me.m_Mode.RawValue)
            Return bytes.ToArray()
        End Function

        ''' <summary>
        ''' Writes the keys Mode, Max, Type and Format that InternalSetupResource reads back. The
        ''' raw values are written as hex strings, and the type and format as full names, or an
        ''' empty string when Nothing.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("Mode", NeuronChipSerializer.ConvertByteArrayToHexString(Me.m_Mode.RawValue))
            info.AddValue("Max", NeuronChipSerializer.ConvertByteArrayToHexString(Me.m_MaxReceiveTime.RawValue))
            If Me.m_NvType IsNot Nothing Then
                info.AddValue("Type", Me.m_NvType.FullTypeName)
            Else
                info.AddValue("Type", String.Empty)
            End If
            If Me.m_Format IsNot Nothing Then
                info.AddValue("Format", Me.m_Format.FullFormatName)
            Else
                info.AddValue("Format", String.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Save and Cancel act only on the two configuration properties; NvType and Format are not
        ''' staged this way.
        ''' </summary>
        Public Overrides Sub Save()
            Me.m_Mode.Save()
            Me.m_MaxReceiveTime.Save()
        End Sub

        Public Overrides Sub Cancel()
            Me.m_Mode.Cancel()
            Me.m_MaxReceiveTime.Cancel()
        End Sub

        Protected Overrides Sub InternalConfigureDevice(platform As Platforms.Platform)
            ' Works when the device is online or its LON service supports writing EEPROM;
            ' otherwise nothing is sent. The file write further down additionally requires the
            ' device to be online.
            If platform.DeviceIsOnline OrElse CType(platform.Device, Network.Data.INetworkObject).GetService(Of ILonService)().IsFeatureSupported(ServerFeature.WriteEEPROM) Then
                NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipNetworkVariableInput_ConfigureDevice_SendingConfig)

                Dim newvar As Network.Data.Lon.INetworkVariable = CType(platform, Platforms.NeuronChip.NeuronChipPlatform).GetNetworkVariable(Me.Index, False)

                ' Type and format are pushed only when they differ from what the variable already
                ' has, which avoids needless change calls on the device.
                If Me.m_NvType IsNot Nothing AndAlso
                     Not newvar.Type.Type.Equals(Me.m_NvType.Type) Then
                    NLog.LogManager.GetLogger("PlatformTraceSource").Info(String.Format(My.Resources.Model_Strings.NeuronChipNetworkVariableInput_ConfigureDevice_ChangingType, Me.Index + 1))
                    newvar.ChangeType(Me.m_NvType, True)
                End If
                If Me.m_Format IsNot Nothing AndAlso
                     Not CType(newvar, ILonDataObject).Format.Equals(Me.m_Format) Then
                    CType(newvar, ILonDataObject).ChangeFormat(Me.m_Format, True)
                End If

                ' Max receive time goes through the variable's configuration property found by the
                ' same TypeIndex query that ReadConfigurationFromDevice uses, and is saved to the
                ' device with Save(True).
                Dim transfer As IConfigurationProperty = CType(CType(newvar, Network.Data.Lon.ILonObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 48), False), IConfigurationProperty)
                CType(transfer, ILonDataObject).RawValue = CType(Me.m_MaxReceiveTime, Network.Data.Lon.ConfigurationProperty).RawValue
                CType(transfer, ILonDataObject).Save(True)

                If GeneralSettings.RenameNetworkVariable = True Then
                    WriteNvName(CType(platform, Platforms.NeuronChip.NeuronChipPlatform), GeneralSettings.AddPrefixToNetWorkVariable)
                End If


                ' The mode bytes land at the same offset the read uses, ConfigurationSize * Index.
                ' A failed write is logged and rethrown.
                If platform.DeviceIsOnline Then
                    Dim transferFile As New Network.Data.Lon.FileTransfer
                    Try
                        transferFile.Data = Me.GetBinarySettings(platform)
                        transferFile.FileIndex = 9
                        transferFile.StartPosition = ConfigurationSize * Me.Index
                        CType(platform.Device, Network.Data.Lon.LonDevice).WriteFtpFile(transferFile)
                        NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipNetworkVariableInput_ConfigureDevice_SendSucceeded)
                    Catch ex As Exception
                        NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipNetworkVariableInput_ConfigureDevice_SendFailed)
                        Throw
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Does nothing unless the target is the same type. NvType and Format go through the
        ''' target's setters, so its platform variable changes as well. ResourceFormat is assigned
        ''' last because the Format setter rebuilds it, and this assignment overrides that with the
        ''' source's value.
        ''' </summary>
        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            If TypeOf resource Is NeuronChipNetworkVariableInput Then
                Dim cr As NeuronChipNetworkVariableInput = resource
                cr.Mode.Value = Me.Mode.Value
                cr.MaxReceiveTime.Value = Me.MaxReceiveTime.Value
                cr.NvType = Me.NvType
                cr.Format = Me.Format
                cr.ResourceFormat = Me.ResourceFormat
            End If
        End Sub


        ''' <summary>
        ''' Needs DevicePlatform to be set. Resets the bound variable's format to the project's SI
        ''' or US default and applies it to the variable, then mirrors its type and format here
        ''' through the setters.
        ''' </summary>
        Public Sub SetResourceFormat() Implements INetworkVariableChangeableType.SetResourceFormat
            Dim bound As Network.Data.Lon.INetworkVariable = CType(Me.DevicePlatform, Platforms.NeuronChip.NeuronChipPlatform).GetNetworkVariable(Me.Index)
            If Me.ResourceManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then CType(bound, Network.Data.Lon.DataEntity).Format.ChangeToDefaultSI() Else CType(bound, Network.Data.Lon.DataEntity).Format.ChangeToDefaultUS()
            CType(bound, Network.Data.Lon.DataEntity).ChangeFormat(CType(bound, Network.Data.Lon.DataEntity).Format)
            Me.NvType = bound.Type
            Me.Format = CType(bound, Network.Data.Lon.DataEntity).Format
        End Sub

#End Region

#Region " Protected Methods (Overridable) "
        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            ' A Name change renames the device variable only when renaming is enabled and a
            ' platform is attached.
            If e.PropertyName = "Name" Then
                If GeneralSettings.RenameNetworkVariable = True AndAlso Me.DevicePlatform IsNot Nothing Then
                    WriteNvName(CType(Me.DevicePlatform, Platforms.NeuronChip.NeuronChipPlatform), GeneralSettings.AddPrefixToNetWorkVariable)
                End If
            End If

        End Sub

#End Region
        ''' <summary>
        ''' Return a valid string based on [fromName]
        ''' </summary>
        Private Function GetValidNvName(fromName As String) As String
            ' Strips each character the platform rejects in file names, then trims surrounding
            ' whitespace.
            For Each invalidChar As Char In Platforms.Platform.GetInvalidFilenameChars()
                fromName = fromName.Replace(invalidChar, "")
            Next
            Return fromName.Trim()
        End Function

        ''' <summary>
        ''' Write the nv name to device with/without [nvi] prefix
        ''' </summary>
        ''' <param name="addNvPrefix">TRUE: append [nvi] prefix to name</param>
        Private Sub WriteNvName(platform As Platforms.NeuronChip.NeuronChipPlatform, addNvPrefix As Boolean)

            'Change NV name in device the same name to ours
            Dim newvar = CType(CType(platform, Platforms.Platform), Platforms.NeuronChip.NeuronChipPlatform).GetNetworkVariable(Me.Index)
            ' A missing or default display name reverts the variable to its programmatic name.
            ' Otherwise the cleaned name is used, prefixed with "nvi" when requested and not
            ' already starting with it in any case: "Setpoint" becomes "nviSetpoint", while
            ' "NVIFlow" stays as it is.
            If (newvar IsNot Nothing) Then
                If Name Is Nothing OrElse String.Equals(Name, GetDefaultNameToDisplay(), StringComparison.InvariantCultureIgnoreCase) Then
                    'default name, we should set adn resource name to programmatic name
                    newvar.Rename(CType(newvar, ILonObject).ProgrammaticName, True)
                Else
                    Try
                        Dim validName = GetValidNvName(Name)
                        newvar.Rename(IIf(addNvPrefix AndAlso validName.ToLower().StartsWith("nvi") = False, "nvi", String.Empty) + validName, False)
                    Catch ex As Exception
                        ' Rename failures for custom names are logged and swallowed; the
                        ' default-name branch above is not wrapped this way.
                        ErrorManager.LogError(ex)
                    End Try

                End If
            End If
        End Sub
#Region " IValueHolder "

        ''' <summary>
        ''' Raises ValueChanged first, then a PropertyChanged for "Value", so listeners of either
        ''' kind are told.
        ''' </summary>
        Private Sub NotifyValueChanged() Implements IValueHolder.NotifyValueChanged
            OnValueChanged(EventArgs.Empty)
            OnPropertyChanged(New PropertyChangedEventArgs(Me, "Value"))
        End Sub

#End Region

#Region " IValueHolder "
        ' IValueHolder Interface implementation

        Protected Overridable Sub OnValueChanged(e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub
        Public Event ValueChanged As IValueHolder.ValueChangedEventHandler Implements IValueHolder.ValueChanged

#End Region

    End Class


End Namespace
