' Keeps a device's global minimum send time, maximum send time and location as unbound
' configuration properties and moves them between local state, serialization and the device.
' InternalSetupResource gives them their formats, then fills them either from the hex strings kept
' by the deserialization constructor or, for a new resource, from the defaults 30, 600 and the
' device name. ReadConfigurationFromDevice pulls the three values from configuration properties
' found by type index on the node object and the free programmable object; InternalConfigureDevice
' writes them back, stamps the resource version and saves. The two send times share a container
' used for save, cancel, copy and measurement-system changes, while location is handled beside it.
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Platforms

Imports Braretix.Shared.Properties
Imports NLog
Imports Braretix.Gpl.Model.My.Resources

Namespace Configuration.NeuronChip

    <Serializable()>
    <LegacyTypeSupported(ResourceType.DeviceOptions)>
    <ComponentModel.Description("Device Options")>
    Public Class NeuronChipDeviceOptions
        Inherits ConfigurableResource

#Region " Properties "

        ''' <summary>
        ''' Exposes the property object itself, so callers change its value in place rather than
        ''' replacing it.
        ''' </summary>
        Public ReadOnly Property GlobalMinSendtime As UnboundConfigurationProperty
            Get
                Return m_GlobalMinSendtime
            End Get
        End Property


        Public ReadOnly Property GlobalMaxSendtime As UnboundConfigurationProperty
            Get
                Return m_GlobalMaxSendtime
            End Get
        End Property

        Public ReadOnly Property Location As UnboundConfigurationProperty
            Get
                Return m_Location
            End Get
        End Property

#End Region

#Region " Private Data Members "
        'Value sources
        Private Const CM_MIN_SEND_TIME As Integer = 30
        ''' <summary>
        ''' These defaults are assigned through Value, not RawValue, so the format set in
        ''' InternalSetupResource decides how they are encoded.
        ''' </summary>
        Private Const CM_MAX_SEND_TIME As Integer = 600
        <NonSerialized()>
        Private m_GlobalMinSendtime As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_GlobalMaxSendtime As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_Location As New UnboundConfigurationProperty
        ''' <summary>
        ''' Groups only the two send times; location is added to no container and is saved or
        ''' cancelled on its own.
        ''' </summary>
        <NonSerialized()>
        Private m_AllCps As New UnboundDataEntityContainer


        <NonSerialized()>
        Private m_SerializedData As SerializationInfo
#End Region

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
            InitializeObjects()
        End Sub

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            InitializeObjects()

            ' The values cannot be decoded here because their formats are only applied in
            ' InternalSetupResource.
            m_SerializedData = info
        End Sub

#Region " Initialization "

        Private Sub InitializeObjects()

            ' Only the send times are registered, which is why ChangeMeasurementSystem and CopyTo
            ' never touch location.
            m_AllCps.DataEntities.Add(m_GlobalMinSendtime)
            m_AllCps.DataEntities.Add(m_GlobalMaxSendtime)

        End Sub

        Protected Overrides Sub InternalSetupResource()

            ' Formats are applied before any value is assigned so that the raw bytes and defaults
            ' below are read with the right types.
            m_GlobalMinSendtime.ChangeFormat(New TypeFormatInfo("SCPTminSendTime"))
            m_GlobalMaxSendtime.ChangeFormat(New TypeFormatInfo("SCPTmaxSendTime"))
            m_Location.ChangeFormat(New TypeFormatInfo("SCPTlocation"))

            ' Deserialized data takes priority over defaults; GetString throws if any of the three
            ' keys is absent.
            If m_SerializedData IsNot Nothing Then
                m_GlobalMinSendtime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MIST"))
                m_GlobalMaxSendtime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MXST"))
                m_Location.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("LOC"))
                m_SerializedData = Nothing
                ' Save after loading so the restored values become the committed state that Cancel
                ' returns to.
                Save()
            Else
                ' A resource that is neither deserialized nor new keeps whatever values it already
                ' has.
                If IsNew Then
                    m_GlobalMinSendtime.Value = CM_MIN_SEND_TIME
                    m_GlobalMaxSendtime.Value = CM_MAX_SEND_TIME
                    m_Location.Value = DevicePlatform.Device.Name
                    Save()
                End If

            End If


        End Sub

#End Region

#Region "Configuration"

        Public Overrides Sub ReadConfigurationFromDevice(platform As Braretix.Gpl.Model.Platforms.Platform)
            Dim log As Logger = LogManager.GetLogger("PlatformTraceSource")
            log.Info(Model_Strings.NeuronChipDeviceOptions_ReadConfigurationFromDevice_Reading)

            Try
                ' Location is the configuration property with type index 17 on the node object;
                ' the casts require a NeuronChipPlatform and throw otherwise.
                Dim lonCp As IConfigurationProperty = CType(CType(CType(platform, Platforms.NeuronChip.NeuronChipPlatform).Device.GetEntityFromQuery(
                                                         "LonMarkObjects:TypeIndex=" & Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.NodeObjectLonMarkObjectTypeIndex), ILonMarkObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 17), False), IConfigurationProperty)
                ' Refresh(False) fetches the current value before its raw bytes are copied.
                lonCp.Refresh(False)
                m_Location.RawValue = lonCp.RawValue

                Dim FreeProgObject As ILonMarkObject
                FreeProgObject = CType(platform, Platforms.NeuronChip.NeuronChipPlatform).GetFreeProgObject

                ' Minimum send time is type index 52 and maximum send time type index 49 on the
                ' free programmable object; unlike InternalConfigureDevice, no check for Nothing
                ' is made here.
                lonCp = CType(FreeProgObject.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False), IConfigurationProperty)
                lonCp.Refresh(False)
                m_GlobalMinSendtime.RawValue = lonCp.RawValue

                lonCp = CType(FreeProgObject.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False), IConfigurationProperty)
                lonCp.Refresh(False)
                m_GlobalMaxSendtime.RawValue = lonCp.RawValue


                ' Saved only after all three reads succeed; an exception partway leaves earlier
                ' properties assigned but unsaved.
                Save()
            Catch timeoutException As ArgumentOutOfRangeException
                'Do nothing. This is not a timeout
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(Model_Strings.NeuronChipDeviceOptions_ReadConfigurationFromDevice_ReadingFailed)
                Throw
            End Try

            ' Also reached after an ArgumentOutOfRangeException, since that catch swallows it and
            ' execution continues here.
            log.Info(Model_Strings.NeuronChipDeviceOptions_ReadConfigurationFromDevice_ReadingSucceeded)

        End Sub

        ''' <summary>
        ''' Writes raw bytes as hex strings under the keys InternalSetupResource reads back after
        ''' deserialization.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            info.AddValue("MIST", NeuronChipSerializer.ConvertByteArrayToHexString(m_GlobalMinSendtime.RawValue))
            info.AddValue("MXST", NeuronChipSerializer.ConvertByteArrayToHexString(m_GlobalMaxSendtime.RawValue))
            info.AddValue("LOC", NeuronChipSerializer.ConvertByteArrayToHexString(m_Location.RawValue))
        End Sub

        ''' <summary>
        ''' Location is not in m_AllCps, so only the two send times switch measurement system.
        ''' </summary>
        Public Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            For Each cp As UnboundConfigurationProperty In m_AllCps.DataEntities
                CType(cp, DataEntity).ChangeMeasurementSystem(newSystem)
            Next
        End Sub

        Public Overrides Sub Save()
            m_AllCps.Save()
            CType(m_Location, DataEntity).Save()
        End Sub

        Public Overrides Sub Cancel()
            m_AllCps.Cancel()
            ' Location is cancelled through its ConfigurationProperty type while Save goes through
            ' DataEntity; both reach it outside the container.
            CType(m_Location, ConfigurationProperty).Cancel()
        End Sub

        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platforms.Platform)

            ' When offline nothing is written, the resource version is not stamped and no local
            ' save occurs.
            If platform.DeviceIsOnline Then
                Dim log As Logger = LogManager.GetLogger("PlatformTraceSource")
                log.Info(Model_Strings.NeuronChipDeviceOptions_ConfigureDevice_SendingConfig)

                Try
                    Dim lonCp As IConfigurationProperty = CType(CType(CType(platform, Platforms.NeuronChip.NeuronChipPlatform).Device.GetEntityFromQuery(
                                                                                                      "LonMarkObjects:TypeIndex=" & Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.NodeObjectLonMarkObjectTypeIndex), ILonMarkObject).GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 17), False), IConfigurationProperty)
                    ' Location is written without a check for Nothing, whereas the send-time
                    ' properties below are skipped if the device lacks them.
                    lonCp.RawValue = m_Location.RawValue
                    lonCp.Save(True)

                    Dim FreeProgObject As ILonMarkObject
                    FreeProgObject = CType(platform, Platforms.NeuronChip.NeuronChipPlatform).GetFreeProgObject

                    lonCp = CType(FreeProgObject.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 52), False), IConfigurationProperty)
                    If lonCp IsNot Nothing Then
                        lonCp.RawValue = m_GlobalMinSendtime.RawValue
                        lonCp.Save(True)
                    End If

                    lonCp = CType(FreeProgObject.GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", 49), False), IConfigurationProperty)
                    If lonCp IsNot Nothing Then
                        lonCp.RawValue = m_GlobalMaxSendtime.RawValue
                        lonCp.Save(True)
                    End If


                    ' The version is stamped only after every write has completed without
                    ' throwing.
                    ResourceVersionManager.SetResourceVersion(Me, platform)

                    log.Info(Model_Strings.NeuronChipDeviceOptions_ConfigureDevice_SendSucceeded)
                    Me.Save()
                Catch ex As Exception
                    log.Error(Model_Strings.NeuronChipDeviceOptions_ConfigureDevice_SendFailed)
                    Throw
                End Try

            End If
        End Sub
        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
            If TypeOf resource Is NeuronChipDeviceOptions Then
                Dim otherDevOptsResource As NeuronChipDeviceOptions = DirectCast(resource, NeuronChipDeviceOptions)
                ' Copies only the contents of m_AllCps, so the target's location stays as it was;
                ' targets of other types are ignored.
                Me.m_AllCps.CopyTo(otherDevOptsResource.m_AllCps)

            End If

        End Sub
#End Region

    End Class

End Namespace
