' Holds the configuration of one output network variable, chosen by Index, on a Neuron-chip
' platform: its maximum and minimum send-time configuration properties, its network-variable type
' and its display format. The two properties and the type and format are not serialized directly.
' GetObjectData writes hex bytes and type and format names, and InternalSetupResource rebuilds
' them from the info kept by the deserialization constructor. ReadConfigurationFromDevice first
' syncs type and format from the device variable, then copies both properties from it.
' InternalConfigureDevice pushes a changed type or format, both properties and optionally the
' variable's name back to the device. Setting Format also picks the ResourceFormat (enumeration,
' DRF or none) and forwards the format to the device variable whenever a platform is attached.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared
Imports Braretix.Shared.Runtime
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Gpl.Model.Mappings.NeuronChip
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Neuron

Namespace Configuration.NeuronChip

    ''' <summary>
    ''' NeuronChipNetworkVariableOutput is a class used to store the configuration of a network variable output
    ''' on classic neuron platforms in a Project.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable(), Description("Network Variable Output")> _
    <IncludeInStatistics(True)> _
    <LegacyTypeSupported(ResourceType.NetworkVariableOutput)> _
    Partial Public Class NeuronChipNetworkVariableOutput
        Inherits ConfigurableResource
        Implements INetworkVariableChangeableType, IValueHolder

        '*******************************************************************************************
        '2.0 : Constants
        Private Const ConfigurationSize As Integer = 3
        '*******************************************************************************************
        '2.1.1 : Device
        <NonSerialized()> Private m_MaxSendTime As New UnboundConfigurationProperty
        <NonSerialized()> Private m_MinSendTime As New UnboundConfigurationProperty
        ''' <summary>
        ''' Type and format are kept unserialized and persisted as their full names under "Type" and
        ''' "Format", with an empty string standing for Nothing.
        ''' </summary>
        <NonSerialized()> Private m_NvType As TypeFormatInfo
        <NonSerialized()> Private m_Format As TypeFormatInfo
        ''' <summary>
        ''' Set by the deserialization constructor and cleared by InternalSetupResource once its
        ''' "Max", "Min", "Type" and "Format" entries have been applied.
        ''' </summary>
        <NonSerialized()> Private m_SerializedData As SerializationInfo

        '*******************************************************************************************
        '2.2 : ResourceParameters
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

        Public Property NvType() As TypeFormatInfo Implements INetworkVariableChangeableType.NvType
            Get
                Return m_NvType
            End Get
            Set(ByVal Value As TypeFormatInfo)
                ' The event arguments are built before assignment so they carry the old type as
                ' well as the new one.
                Dim pcea As New PropertyChangedEventArgs(Me, "NvType", m_NvType, Value)
                m_NvType = Value
                OnPropertyChanged(pcea)
            End Set
        End Property

        Public Property Format() As TypeFormatInfo Implements INetworkVariableChangeableType.Format
            Get
                Return m_Format
            End Get
            Set(ByVal value As TypeFormatInfo)
                Dim pcea As New PropertyChangedEventArgs(Me, "Format", m_Format, value)
                m_Format = value
                ' Every format change is mirrored onto the platform's network variable for this
                ' Index. This assumes the attached platform is a NeuronChipPlatform.
                If DevicePlatform IsNot Nothing Then
                    CType(DevicePlatform, NeuronChipPlatform).GetNetworkVariable(Index, True).ChangeFormat(m_Format)
                End If

                'Si ce n'est pas une struct, on cree une shape DRF Format sinon on ne cree rien.
                If m_Format IsNot Nothing AndAlso Not m_Format.TypeRootNode.IsStructure Then
                    ' An enumeration root gets an EnumFormat whose key is looked up in the DRF
                    ' enumeration manager. Any other non-structure gets a DrfFormat with
                    ' AutoSelect off. A structure or a Nothing format clears ResourceFormat.
                    If TypeOf (m_Format.TypeRootNode) Is EnumTreeNode Then
                        Dim ef As New EnumFormat
                        ef.ManagerKey = CustomEnumerations.Lon.DrfEnumerationManager.Instance.ManagerKey
                        ef.EnumerationKey = CustomEnumerations.Lon.DrfEnumerationManager.Instance.GetEnumeration(CType(m_Format.TypeRootNode, EnumTreeNode).Enumeration).Key
                        Me.ResourceFormat = ef
                    Else
                        Dim dpf As New DrfFormat(m_Format)
                        dpf.AutoSelect = False
                        Me.ResourceFormat = dpf
                    End If
                Else
                    Me.ResourceFormat = Nothing
                End If
                ' Listeners are notified only after ResourceFormat has been updated to match the
                ' new format.
                OnPropertyChanged(pcea)
            End Set
        End Property

        '2.4 Constructors, Destructors
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
            InitializeObjects()
        End Sub

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

            InitializeObjects()

            ' Only stored here and applied in InternalSetupResource, after the send-time
            ' properties have their formats.
            m_SerializedData = info
        End Sub

        '*******************************************************************************************
        '2.5 : ReadConfigurationFromDevice(ByVal platform As Platform)

        Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platform)

            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipNetworkVariableOutput_ReadConfigurationFromDevice_Reading)

            Try

                ' Type and format are synced first, so the resource matches the device variable
                ' before its configuration properties are copied.
                RefreshTypeFromVariable(platform)

                Dim nvo As INetworkVariable = CType(platform, NeuronChipPlatform).GetNetworkVariable(Index, True)

                Dim config As IConfigurationProperty
                ' The property whose type index is 49 feeds MaxSendTime, and the one with index 52
                ' (below) feeds MinSendTime. InternalConfigureDevice writes them back through the
                ' same indexes. Refresh reloads the device value before its raw bytes are copied.
                config = CType(DirectCast(nvo, ILonObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False), IConfigurationProperty)
                CType(config, ILonDataObject).Refresh()
                m_MaxSendTime.RawValue = CType(config, ILonDataObject).RawValue

                config = CType(DirectCast(nvo, ILonObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False), IConfigurationProperty)
                CType(config, ILonDataObject).Refresh()
                m_MinSendTime.RawValue = CType(config, ILonDataObject).RawValue

                Save()

            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipNetworkVariableOutput_ReadConfigurationFromDevice_ReadFailed)
                Throw
            End Try

            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipNetworkVariableOutput_ReadConfigurationFromDevice_ReadSucceeded)

        End Sub

        ''' <summary>
        ''' Reloads the device variable's type. When it differs from the stored NvType, the
        ''' variable's format is reset to the default for the project's measurement system; when it
        ''' matches, the device's current format is kept. Both are then assigned through the
        ''' properties, so change events fire and the Format setter updates ResourceFormat and the
        ''' device variable.
        ''' </summary>
        Public Sub RefreshTypeFromVariable(ByVal platform As Platform)

            Dim nvo As INetworkVariable = CType(platform, NeuronChipPlatform).GetNetworkVariable(Index, True)

            nvo.RefreshType()
            If NvType <> nvo.Type Then
                If Me.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                    nvo.Format.ChangeToDefaultSI()
                Else
                    nvo.Format.ChangeToDefaultUS()
                End If
            End If

            NvType = nvo.Type
            Format = nvo.Format
        End Sub

        '*******************************************************************************************
        '2.6 : InitializeObjects()
        Private Sub InitializeObjects()
        End Sub

        '*******************************************************************************************
        '2.8 : SetupResource()
        Protected Overrides Sub InternalSetupResource()
            ' Formats are set before any raw bytes or default values are assigned to the two
            ' properties.
            m_MaxSendTime.ChangeFormat(New TypeFormatInfo("SCPTmaxSendTime"))
            m_MinSendTime.ChangeFormat(New TypeFormatInfo("SCPTminSendTime"))

            If m_SerializedData IsNot Nothing Then
                'This is an existent resource!
                m_MaxSendTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Max"))
                m_MinSendTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Min"))

                Dim strType As String = m_SerializedData.GetString("Type")
                ' An empty "Type" entry, which is what GetObjectData writes for Nothing, leaves
                ' m_NvType unset. The field is assigned directly, so no change event is raised for
                ' the type.
                If Not String.IsNullOrEmpty(strType) Then
                    m_NvType = New TypeFormatInfo(strType)
                End If

                Dim strFormat As String = m_SerializedData.GetString("Format")
                If Not String.IsNullOrEmpty(strFormat) Then
                    ' Unlike the type, the format goes through the property, so ResourceFormat is
                    ' rebuilt and the device variable is updated if a platform is attached.
                    Format = New TypeFormatInfo(strFormat)
                End If

                m_SerializedData = Nothing
                Save()
            ElseIf IsNew Then
                'This is a new resource : we set the default values
                m_MinSendTime.Value = &HA
                ' Defaults are a minimum send time of 10 and a maximum of 600 in the properties'
                ' own formats. SetResourceFormat then needs DevicePlatform to be a
                ' NeuronChipPlatform, because it reads the device variable to pick the default
                ' type and format.
                m_MaxSendTime.Value = &H258
                SetResourceFormat()
                Save()
            End If

        End Sub


        '*******************************************************************************************
        '2.10 : GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            info.AddValue("Max", NeuronChipSerializer.ConvertByteArrayToHexString(m_MaxSendTime.RawValue))
            info.AddValue("Min", NeuronChipSerializer.ConvertByteArrayToHexString(m_MinSendTime.RawValue))

            ' Nothing is written as an empty string because InternalSetupResource treats an empty
            ' entry as "not set".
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

        '**************************************Methods from IPlatformResource***************************************

        '*******************************************************************************************
        '2.9 : Save()
        Public Overrides Sub Save()
            m_MaxSendTime.Save()
            m_MinSendTime.Save()
        End Sub

        '*******************************************************************************************
        '2.10 : Cancel()
        Public Overrides Sub Cancel()
            m_MaxSendTime.Cancel()
            m_MinSendTime.Cancel()
        End Sub

        '****************************************************************************************
        '4.9 : ConfigureDevice() 
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)
            ' Configuration proceeds either when the device is online or when its ILonService
            ' reports the NetworkImage feature. Otherwise the method does nothing.
            If platform.DeviceIsOnline OrElse CType(platform.Device, INetworkObject).GetService(Of ILonService)().IsFeatureSupported(ServerFeature.NetworkImage) Then

                NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipNetworkVariableOutput_ConfigureDevice_SendingConfig)

                Try

                    Dim nvo As INetworkVariable = CType(platform, NeuronChipPlatform).GetNetworkVariable(Index, True)

                    If m_NvType IsNot Nothing Then
                        ' The type is changed only when the underlying types differ, so an
                        ' unchanged type causes no device write.
                        If Not nvo.Type.Type.Equals(m_NvType.Type) Then
                            NLog.LogManager.GetLogger("PlatformTraceSource").Info(String.Format(My.Resources.Model_Strings.NeuronChipNetworkVariableOutput_ConfigureDevice_ChangingType, Index + 1))
                            nvo.ChangeType(m_NvType, True)
                        End If
                    End If

                    If m_Format IsNot Nothing Then
                        ' The format is likewise pushed only when it differs from the device
                        ' object's current format.
                        If Not CType(nvo, ILonDataObject).Format.Equals(m_Format) Then
                            CType(nvo, ILonDataObject).ChangeFormat(m_Format, True)
                        End If
                    End If

                    Dim config As IConfigurationProperty = CType(DirectCast(nvo, ILonObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False), IConfigurationProperty)
                    ' Each property's raw bytes are copied onto the device configuration property
                    ' with the same type index used when reading, then saved with Save(True).
                    CType(config, ILonDataObject).RawValue = m_MaxSendTime.RawValue
                    CType(config, ILonDataObject).Save(True)

                    config = CType(DirectCast(nvo, ILonObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False), IConfigurationProperty)
                    CType(config, ILonDataObject).RawValue = m_MinSendTime.RawValue
                    CType(config, ILonDataObject).Save(True)

                    If GeneralSettings.RenameNetworkVariable Then
                        ' The variable is renamed only while the renaming setting is on. A failing
                        ' custom rename is logged inside WriteNvName and does not fail the
                        ' configuration.
                        WriteNvName(CType(platform, NeuronChipPlatform), GeneralSettings.AddPrefixToNetWorkVariable)
                    End If

                    NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipNetworkVariableOutput_ConfigureDevice_SendSucceeded)
                Catch ex As Exception
                    NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipNetworkVariableOutput_ConfigureDevice_SendFailed)
                    Throw
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Any other resource type is ignored silently. Values are copied through Value rather than
        ''' raw bytes, and assigning Format runs the target's setter, so the target's ResourceFormat
        ''' and device variable are updated too.
        ''' </summary>
        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)

            If TypeOf resource Is NeuronChipNetworkVariableOutput Then
                Dim target As NeuronChipNetworkVariableOutput = CType(resource, NeuronChipNetworkVariableOutput)

                target.MaxSendTime.Value = MaxSendTime.Value
                target.MinSendTime.Value = MinSendTime.Value
                target.NvType = NvType
                target.Format = Format
                target.ResourceFormat = ResourceFormat
            End If
        End Sub

        ''' <summary>
        ''' Resets the device variable's format to the SI or US default for the project, applies it
        ''' to the device object, then mirrors the variable's type and format into this resource. It
        ''' requires DevicePlatform to be a NeuronChipPlatform.
        ''' </summary>
        Public Sub SetResourceFormat() Implements INetworkVariableChangeableType.SetResourceFormat
            Dim nvo As INetworkVariable = CType(DevicePlatform, NeuronChipPlatform).GetNetworkVariable(Index, True)

            If Me.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                nvo.Format.ChangeToDefaultSI()
            Else
                nvo.Format.ChangeToDefaultUS()
            End If

            CType(nvo, Lon.ILonDataObject).ChangeFormat(nvo.Format, True)

            NvType = nvo.Type
            Format = nvo.Format
        End Sub

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            ' Every name change is pushed to the device while renaming is enabled and a
            ' DevicePlatform, a NeuronChipPlatform, is set.
            If e.PropertyName = "Name" AndAlso GeneralSettings.RenameNetworkVariable AndAlso DevicePlatform IsNot Nothing Then
                WriteNvName(CType(DevicePlatform, NeuronChipPlatform), GeneralSettings.AddPrefixToNetWorkVariable)
            End If
        End Sub

        ''' <summary>
        ''' Removes every character listed by Platform.GetInvalidFilenameChars, then trims, for
        ''' example "  Fan1  " becomes "Fan1".
        ''' </summary>
        Private Function GetValidNvName(ByVal nvName As String) As String
            For Each c As Char In Platform.GetInvalidFilenameChars
                nvName = nvName.Replace(c, "")
            Next
            Return nvName.Trim
        End Function
        Private Sub WriteNvName(platform As NeuronChipPlatform, ByVal addNvPrefix As Boolean)
            Dim nvo As INetworkVariable = platform.GetNetworkVariable(Index, True)

            If nvo IsNot Nothing Then
                ' A missing name, or one equal to the default display name in any letter case,
                ' restores the variable's programmatic name instead of writing a custom one.
                If Name Is Nothing OrElse String.Equals(Name, GetDefaultNameToDisplay, StringComparison.InvariantCultureIgnoreCase) Then
                    nvo.Rename(CType(nvo, ILonObject).ProgrammaticName, True)
                Else
                    Try
                        Dim fname As String = GetValidNvName(Name)
                        ' With the prefix option on, "Fan" becomes "nvoFan". "NvoFan" is left as
                        ' is, because the check is done on the lower-cased name. Errors are
                        ' logged, not rethrown.
                        nvo.Rename(CStr(IIf(addNvPrefix AndAlso Not fname.ToLower.StartsWith("nvo"), "nvo", String.Empty) & fname), False)
                    Catch ex As Exception
                        ErrorManager.LogError(ex)
                    End Try
                End If
            End If
        End Sub

        ' ValueChanged Event
        ' event that will be given to the block to invalidate it when the default value change
        Public Event ValueChanged As IValueHolder.ValueChangedEventHandler Implements IValueHolder.ValueChanged

        ' method to be called when the value is changed
        Private Sub IValueHolder_NotifyValueChanged() Implements IValueHolder.NotifyValueChanged
            ' ValueChanged is raised first, then a PropertyChanged for "Value".
            OnValueChanged(EventArgs.Empty)
            OnPropertyChanged(New PropertyChangedEventArgs(Me, "Value"))
        End Sub

        Protected Overridable Sub OnValueChanged(e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub
    End Class

End Namespace
