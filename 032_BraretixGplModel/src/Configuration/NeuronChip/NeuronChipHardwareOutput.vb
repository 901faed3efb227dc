' Models one hardware output of a NeuronChip device as a configurable resource. Its four
' configuration properties (signal type, minimum, maximum, reverse action) sit in one container
' whose order fixes the binary record that is read from and written to device file 6 at a slot
' chosen by the output's index. A separate value and mode pair holds the output's current value
' and its auto or manual state, and a linked PWM resource adds a period when there is one.
' Serialization stores each piece as a hex string. Restoring is split in two: the deserialization
' constructor keeps the data, and InternalSetupResource applies it later, then commits it with
' Save.
Option Explicit On
Option Infer On
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Description
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports NLog

Namespace Configuration.NeuronChip

    ''' <summary>
    ''' Every field below is NonSerialized because GetObjectData writes each value under its own key
    ''' and InternalSetupResource reads them back.
    ''' </summary>
    <Serializable(),
        Description("Hardware Output"),
    IncludeInStatistics(True),
    LegacyTypeSupported(ResourceType.HardwareOutput)> _
    Public Class NeuronChipHardwareOutput
        Inherits ConfigurableResource
        Implements IModifyValue
        Implements ICommissionnable
        Implements IValueHolder

        ''' <summary>
        ''' Bytes in one output's record in device file 6. ReadConfigurationFromDevice uses it both
        ''' as the slot stride and as the read length, so the raw lengths of the four properties
        ''' together must add up to it.
        ''' </summary>
        Public Const OutputConfigurationSize As Integer = 6
        Public Const NumberOfOutputConfig As Integer = 16
        Public Const ValueLength As Integer = 2
        Public Const ModeLength As Integer = 1

        <NonSerialized()>
        Private WithEvents m_SignalType As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_MinValue As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_MaxValue As New UnboundConfigurationProperty
        <NonSerialized()>
        Private m_ReverseAction As New UnboundConfigurationProperty

        <NonSerialized()>
        Private m_PwmPeriodResource As NeuronChipHardwareOutputPwm
        <NonSerialized()>
        Private m_AllCps As UnboundDataEntityContainer = New UnboundDataEntityContainer

        <NonSerialized()>
        Private m_Value As ScalarTreeNode
        <NonSerialized()>
        Private m_Mode As BitFieldTreeNode

        <NonSerialized()>
        Private m_SerializedData As System.Runtime.Serialization.SerializationInfo
        <NonSerialized()>
        Private m_Commissionned As Boolean

        <NonSerialized()>
        Private m_OutputSignalTypesTypeIndex As Integer
        <NonSerialized()>
        Private m_Loading As Boolean

#Region "Properties"

        Public ReadOnly Property SignalType As UnboundConfigurationProperty
            Get
                Return m_SignalType
            End Get
        End Property

        Public ReadOnly Property MinValue As UnboundConfigurationProperty
            Get
                Return m_MinValue
            End Get
        End Property

        Public ReadOnly Property MaxValue As UnboundConfigurationProperty
            Get
                Return m_MaxValue
            End Get
        End Property

        Public ReadOnly Property ReverseAction As UnboundConfigurationProperty
            Get
                Return m_ReverseAction
            End Get
        End Property

        Public ReadOnly Property PwmPeriod As UnboundConfigurationProperty
            Get
                ' Without a linked PWM resource there is no period to expose, so callers must
                ' handle Nothing.
                If m_PwmPeriodResource IsNot Nothing Then
                    Return m_PwmPeriodResource.PwmPeriod
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Property PwmPeriodResource As NeuronChipHardwareOutputPwm
            Get
                Return m_PwmPeriodResource
            End Get
            Set(ByVal value As NeuronChipHardwareOutputPwm)
                m_PwmPeriodResource = value
            End Set
        End Property
        Public Property Value As ScalarTreeNode Implements IModifyValue.Value
            Get
                Return m_Value
            End Get
            Set(ByVal value As ScalarTreeNode)
                m_Value = value
            End Set
        End Property

        ''' <summary>
        ''' La valeur actuelle de l'objet hardware output en mode auto ou manu.
        ''' </summary>

        Public Property Mode As BitFieldTreeNode Implements IModifyValue.Mode
            Get
                Return m_Mode
            End Get
            Set(ByVal value As BitFieldTreeNode)
                m_Mode = value
            End Set
        End Property

        Public Property Commissionned As Boolean Implements ICommissionnable.Commissionned
            Get
                Return m_Commissionned
            End Get
            Set(ByVal value As Boolean)
                m_Commissionned = value
            End Set
        End Property

        Public Overrides Property Active As Boolean
            Get
                Return MyBase.Active
            End Get
            Set(ByVal value As Boolean)
                ' When no platform is attached, the flag is stored as given.
                If DevicePlatform Is Nothing Then
                    MyBase.Active = value
                    Return
                End If

                ' With a platform attached, a request to deactivate is ignored while the signal
                ' type is 5 (Floating in GetSignalTypeDescription). For example, setting False on
                ' a Floating output leaves Active unchanged, while setting True always goes
                ' through.
                If value OrElse m_SignalType.Value <> 5 Then
                    MyBase.Active = value
                End If
            End Set
        End Property

#End Region

#Region "Events"

        Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IValueHolder.ValueChanged

#End Region

#Region "Constructors"

        Public Sub New(ByVal index As System.Int32)
            MyBase.New(index)
            InitializeObjects()
        End Sub

        ''' <summary>
        ''' Deserialization constructor. The properties only exist after InitializeObjects has run,
        ''' so the stored values cannot be applied here; info is kept for InternalSetupResource.
        ''' </summary>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            InitializeObjects()
            m_SerializedData = info
        End Sub

#End Region

#Region "Methods"

        Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platforms.Platform)
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareOutput_ReadConfigurationFromDevice_ReadingConfig)

            Try
                Dim ftpFile As New FileTransfer
                ' The slot offset is the record size times the zero-based index. For example,
                ' index 2 starts at byte 12 and 6 bytes are read.
                ftpFile.FileIndex = 6
                ftpFile.StartPosition = OutputConfigurationSize * Index
                ftpFile.ReadBufferLength = OutputConfigurationSize
                CType(platform.Device, LonDevice).ReadFtpFile(ftpFile)
                Me.ReadConfigurationFromDevice(ftpFile.Data)
            Catch ex As ArgumentOutOfRangeException
                ' Out-of-range reads are not rethrown; the signal type is reset to 0 (Unassigned)
                ' and execution carries on to the success log.
                m_SignalType.Value = 0
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipHardwareOutput_ReadConfigurationFromDevice_ReadFailed)
                ' Any other failure is logged and then passed on to the caller unchanged.
                Throw
            End Try
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareOutput_ReadConfigurationFromDevice_ReadSucceeded)
        End Sub

        Public Overloads Sub ReadConfigurationFromDevice(ByVal configuration As Byte())
            Dim offset As Int32
            Dim property_value() As Byte
            ' Splits the buffer into consecutive slices, one per property, each as long as that
            ' property's current raw value. The offset starts at 0 and moves forward by each
            ' slice's length, so the buffer must hold at least the combined length.
            For Each unboundConfigurationProperty As UnboundConfigurationProperty In m_AllCps.DataEntities
                ReDim property_value(unboundConfigurationProperty.RawValue.Length - 1)
                Array.Copy(configuration, offset, property_value, 0, unboundConfigurationProperty.RawValue.Length)
                unboundConfigurationProperty.RawValue = property_value
                offset += unboundConfigurationProperty.RawValue.Length
            Next
            'on sauvegarde pour que l'objet soit marqué "non nouveau". sinon la validation échoue, car
            'signaltype est toujours à 0 (unassigned).
            Save()
        End Sub

        Private Sub InitializeObjects()
            m_SignalType.ChangeFormat(New TypeFormatInfo(Drf.NodeType.UnsignedChar))
            m_MinValue.ChangeFormat(New TypeFormatInfo(Drf.NodeType.SignedLong))
            m_MaxValue.ChangeFormat(New TypeFormatInfo(Drf.NodeType.SignedLong))
            m_ReverseAction.ChangeFormat(New TypeFormatInfo(Drf.NodeType.UnsignedChar))

            ' Cached once per instance from the platform information so that validation does not
            ' look it up again.
            m_OutputSignalTypesTypeIndex = NeuronChipPlatform.PlatformInformation.OutputSignalTypesTypeIndex

            Dim operateinMode As New UserNodeInfo
            operateinMode.SetSize(1)
            ' Parent structure of one byte that holds the mode bit field below.
            Dim OperatingModeListStructure As New StructureTreeNode(Nothing, operateinMode, 1)

            Dim modeUserNodeInfo As New UserNodeInfo
            modeUserNodeInfo.SetSize(1)

            m_Mode = New BitFieldTreeNode(OperatingModeListStructure, modeUserNodeInfo, 0, 1, 1, 0, 0, False, 7, 1)

            Dim hardwareOutputValueUserNodeInfo As New UserNodeInfo
            hardwareOutputValueUserNodeInfo.SetSize(2)
            hardwareOutputValueUserNodeInfo.SetType(Drf.NodeType.SignedLong)
            ' The value is a two-byte SignedLong node with no parent structure.
            m_Value = New ScalarTreeNode(Nothing, hardwareOutputValueUserNodeInfo, 0, 10000, 1, -2, 0)

            ' The order of these additions defines the record layout used by GetBinarySettings and
            ' ReadConfigurationFromDevice; changing it reorders the bytes sent to the device.
            m_AllCps.DataEntities.Add(m_SignalType)
            m_AllCps.DataEntities.Add(m_MinValue)
            m_AllCps.DataEntities.Add(m_MaxValue)
            m_AllCps.DataEntities.Add(m_ReverseAction)
        End Sub

        Protected Overrides Sub InternalSetupResource()
            If m_SerializedData IsNot Nothing Then 'on est en phase de désérialization
                m_Loading = True
                ' Each value comes back from the hex string that GetObjectData stored under the
                ' same key.
                m_SignalType.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("ST"))
                m_MinValue.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MinV"))
                m_MaxValue.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MaxV"))
                m_ReverseAction.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("RA"))
                m_Value.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("VALUE"))
                m_Mode.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MODE"))
                m_Commissionned = m_SerializedData.GetBoolean("COM")

                ' The PWM period is only restored when a PWM resource is already linked, matching
                ' GetObjectData, which writes the key only in that case.
                If m_PwmPeriodResource IsNot Nothing Then
                    m_PwmPeriodResource.PwmPeriod.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Pwm"))
                End If

                ' Clearing the data makes later setup calls take the new-object path instead of
                ' applying the stream again.
                m_SerializedData = Nothing
                m_Loading = False
                ' Saving commits the restored values as the baseline, so a later Cancel falls back
                ' to them rather than to the defaults.
                Save()
                Return
            End If

            ' Defaults for a freshly created output: range 0 to 1000 with no reverse action, saved
            ' so that they become the committed state.
            If IsNew Then
                m_MinValue.Value = 0
                m_MaxValue.Value = 1000
                m_ReverseAction.Value = 0
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Concatenates the raw bytes of the four properties in container order; the result is the
        ''' record that InternalConfigureDevice writes.
        ''' </summary>
        Public Function GetBinarySettings(ByVal platform As Platforms.Platform) As Byte()
            Dim configurationContent As New List(Of Byte)

            For Each cp As UnboundConfigurationProperty In m_AllCps.DataEntities
                configurationContent.AddRange(cp.RawValue)
            Next

            Return configurationContent.ToArray()
        End Function

        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("ST", NeuronChipSerializer.ConvertByteArrayToHexString(m_SignalType.RawValue))
            info.AddValue("MinV", NeuronChipSerializer.ConvertByteArrayToHexString(m_MinValue.RawValue))
            info.AddValue("MaxV", NeuronChipSerializer.ConvertByteArrayToHexString(m_MaxValue.RawValue))
            info.AddValue("RA", NeuronChipSerializer.ConvertByteArrayToHexString(m_ReverseAction.RawValue))
            info.AddValue("VALUE", NeuronChipSerializer.ConvertByteArrayToHexString(m_Value.RawValue))
            info.AddValue("MODE", NeuronChipSerializer.ConvertByteArrayToHexString(m_Mode.RawValue))
            info.AddValue("COM", m_Commissionned)
            ' The PWM key is only written when a PWM resource is linked, so streams without one
            ' carry no "Pwm" entry.
            If m_PwmPeriodResource IsNot Nothing Then
                info.AddValue("Pwm", NeuronChipSerializer.ConvertByteArrayToHexString(m_PwmPeriodResource.PwmPeriod.RawValue))
            End If
        End Sub

        ''' <summary>
        ''' Only the minimum and maximum are converted; the signal type and reverse action do not
        ''' depend on the measurement system.
        ''' </summary>
        Public Sub ChangeMeasurementSystem(ByVal newSystem As Network.Data.MeasurementSystem)
            m_MinValue.ChangeMeasurementSystem(newSystem)
            m_MaxValue.ChangeMeasurementSystem(newSystem)
        End Sub

        ''' <summary>
        ''' Commits the configuration properties, the linked PWM resource, the mode and the value
        ''' together, so they stay consistent as one unit.
        ''' </summary>
        Public Overrides Sub Save()
            m_AllCps.Save()
            If m_PwmPeriodResource IsNot Nothing Then
                m_PwmPeriodResource.Save()
            End If
            m_Mode.Save()
            m_Value.Save()
        End Sub

        ''' <summary>
        ''' Reverts the same set of objects that Save commits, back to their last saved state.
        ''' </summary>
        Public Overrides Sub Cancel()
            m_AllCps.Cancel()
            If m_PwmPeriodResource IsNot Nothing Then
                m_PwmPeriodResource.Cancel()
            End If
            m_Mode.Cancel()
            m_Value.Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing while the device is offline. Validation runs first, so an unsupported
        ''' signal type throws before any bytes are written.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platforms.Platform)
            If platform.DeviceIsOnline Then
                Me.ValidateConfiguration(platform)
                LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareOutput_ConfigureDevice_SendingConfig)
                Dim ftpFile As New FileTransfer
                Try
                    ftpFile.Data = Me.GetBinarySettings(platform)
                    ftpFile.FileIndex = 6
                    ' The offset uses the actual length of the generated data times the index. It
                    ' only matches the read offset when that length equals
                    ' OutputConfigurationSize.
                    ftpFile.StartPosition = ftpFile.DataLength * Index
                    CType(platform.Device, LonDevice).WriteFtpFile(ftpFile)

                    ' The PWM period is only sent when the signal type's first raw byte is 2 (PWM)
                    ' and a PWM resource is linked.
                    If m_SignalType.RawValue(0) = 2 And m_PwmPeriodResource IsNot Nothing Then
                        m_PwmPeriodResource.ConfigureDevice(platform)
                    End If

                    'Changement du marqueur de version des objets applicatifs correspondants.
                    ResourceVersionManager.SetResourceVersion(Me, platform)
                    LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareOutput_ConfigureDevice_Reset)

                    ' LonMark object names are one-based. For example, index 0 is looked up as
                    ' "HwOutput1", and a missing object aborts with an exception after the file
                    ' has already been written.
                    Dim output = CType(platform.Device, LonDevice).LonMarkObjects("HwOutput" & (Index + 1))
                    If output Is Nothing Then Throw New InvalidOperationException("The hardware output " & (Index + 1) & " doesn't exist.")
                    ' After the new configuration is written, the output object receives a Reset
                    ' request.
                    output.SendRequest(Network.Data.Lon.Drf.ObjectRequest.Reset)

                    LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareOutput_ConfigureDevice_SendSucceeded)
                Catch ex As Exception
                    ' Every failure in the send sequence is logged and rethrown, so the caller
                    ' sees the original exception.
                    LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipHardwareOutput_ConfigureDevice_SendFailed)
                    Throw
                End Try
            End If
        End Sub

        Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
            ' The base rules are checked before the device-specific signal type support.
            MyBase.ValidateConfiguration(platform)
            'Objet hardware output activé sur le device.
            Dim outputCP As Network.Data.Lon.IConfigurationProperty = DirectCast(platform, NeuronChipPlatform).Device _
                    .GetEntityFromQuery(String.Format("LonMarkObjects:ProgrammaticName=HwOutput{0}/ConfigurationProperties:TypeIndex={1}", Index + 1, m_OutputSignalTypesTypeIndex))

            Dim validSignalType As Boolean
            ' When the device exposes no matching property, the signal type is accepted without a
            ' check.
            If outputCP IsNot Nothing Then
                ' Each non-zero signal type maps to one flag node, at index 16 minus the type. For
                ' example, type 3 checks Nodes(13) and must read 1. Type 0 is always accepted, and
                ' values outside 0 to 5 leave the flag False and throw.
                Select Case m_SignalType.Value
                    Case 0
                        validSignalType = True
                    Case 1
                        If DirectCast(outputCP, Network.Data.Lon.ILonDataObject).RootFieldNode.Nodes(15).Value = 1 Then validSignalType = True
                    Case 2
                        If DirectCast(outputCP, Network.Data.Lon.ILonDataObject).RootFieldNode.Nodes(14).Value = 1 Then validSignalType = True
                    Case 3
                        If DirectCast(outputCP, Network.Data.Lon.ILonDataObject).RootFieldNode.Nodes(13).Value = 1 Then validSignalType = True
                    Case 4
                        If DirectCast(outputCP, Network.Data.Lon.ILonDataObject).RootFieldNode.Nodes(12).Value = 1 Then validSignalType = True
                    Case 5
                        If DirectCast(outputCP, Network.Data.Lon.ILonDataObject).RootFieldNode.Nodes(11).Value = 1 Then validSignalType = True
                End Select

                If Not validSignalType Then
                    Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipHardwareOutput_ValidateConfiguration_SignalNotSupported)
                End If
            End If
        End Sub

        Public Function GetFloatingResource() As NeuronChipFloatingOutput
            ' Searches every floating output resource and returns the first one whose hardware
            ' output for this index is this same instance, by reference. Returns Nothing if no
            ' floating output claims it.
            Dim floatingOutputs = ResourceManager.GetResources(GetType(NeuronChipFloatingOutput), True)

            For Each item As NeuronChipFloatingOutput In floatingOutputs
                Dim correspondingHardwareOutput = item.GetHardwareOutputResource(Index)
                If correspondingHardwareOutput Is Me Then Return item
            Next

            Return Nothing
        End Function

        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
            ' A target of any other type is silently ignored.
            If TypeOf resource Is NeuronChipHardwareOutput Then
                Dim hardwareOutputResource = DirectCast(resource, NeuronChipHardwareOutput)
                ' Copies the configuration property values, then the mode and value, and saves
                ' both on the target. The properties and the fields refer to the same nodes, so
                ' each node is saved twice.
                m_AllCps.CopyTo(hardwareOutputResource.m_AllCps)
                hardwareOutputResource.Mode.Value = Me.Mode.Value
                hardwareOutputResource.Value.Value = Me.Value.Value
                hardwareOutputResource.Mode.Save()
                hardwareOutputResource.Value.Save()
                hardwareOutputResource.m_Mode.Save()
                hardwareOutputResource.m_Value.Save()

                Try
                    ' The copied configuration is checked against the target's own platform. If
                    ' its signal type is not supported there, a warning is logged and the target's
                    ' signal type is set to 0 (Unassigned).
                    hardwareOutputResource.ValidateConfiguration(hardwareOutputResource.DevicePlatform)
                Catch ex As InvalidConfigurationException
                    Braretix.Shared.Runtime.ErrorManager.LogMessage(String.Format("Unable to apply the configuration of output #{0} to #{1} due to the following error: {2} The signal type has been changed to Unassigned.", _
                            Index + 1, hardwareOutputResource.Index + 1, ex.Message), "Copy configuration error", Braretix.Shared.Runtime.MessageSeverity.Warning)
                    hardwareOutputResource.SignalType.Value = 0
                End Try

                ' The platform receives the target's new value and mode, and listeners are then
                ' notified through NotifyValueChanged.
                DirectCast(hardwareOutputResource.DevicePlatform, NeuronChipPlatform).ModifyResourceMode(GetType(NeuronChipHardwareOutput), hardwareOutputResource.Index, hardwareOutputResource.m_Value.Value, hardwareOutputResource.m_Mode.Value)
                hardwareOutputResource.NotifyValueChanged()
            End If
        End Sub

        Public Overrides Function CanCopyTo(ByVal resource As ConfigurableResource) As Boolean
            ' The base check decides first. After that, an inactive source may be copied to any
            ' target.
            If Not MyBase.CanCopyTo(resource) Then Return False
            If Not Me.Active Then Return True

            'La relation entre la ressource source et la ressource destination doit être respectée.
            If Me.SignalType.Value = 5 AndAlso DirectCast(resource, NeuronChipHardwareOutput).SignalType.Value <> 5 Then
                Return False
            ElseIf Me.SignalType.Value <> 5 AndAlso DirectCast(resource, NeuronChipHardwareOutput).SignalType.Value = 5 Then
                Return False
            Else
                Return True
            End If
        End Function

        Private Sub m_SignalType_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SignalType.ValueChanged
            ' The same current value is passed as both old and new value. Notifications are
            ' suppressed while InternalSetupResource is restoring serialized data.
            If Not m_Loading Then OnPropertyChanged(New PropertyChangedEventArgs(Me, "SignalType", SignalType.Value, SignalType.Value))
        End Sub

        ''' <summary>
        ''' Raises ValueChanged first and then a PropertyChanged notification for "Value", in that
        ''' order.
        ''' </summary>
        Private Sub NotifyValueChanged() Implements IValueHolder.NotifyValueChanged
            OnValueChanged(EventArgs.Empty)
            OnPropertyChanged(New PropertyChangedEventArgs(Me, "Value"))
        End Sub
        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Public Function GetSignalTypeDescription() As String
            Dim res = String.Empty
            ' Maps the numeric signal type to its display name; any value outside 0 to 5 yields an
            ' empty string.
            Select Case m_SignalType.Value
                Case 0 : res = "Unassigned"
                Case 1 : res = "Digital"
                Case 2 : res = "PWM"
                Case 3 : res = "Analog 0 - 10 V"
                Case 4 : res = "Analog 4 - 20 mA"
                Case 5 : res = "Floating"
            End Select
            Return res
        End Function

#End Region

    End Class
End Namespace
