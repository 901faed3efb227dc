' Holds the PWM period setting of a Neuron-chip hardware output and moves it between the project
' file and the device. The period lives in an unbound configuration property that is not
' serialized directly. GetObjectData stores it as a hex string under "Pwm". The deserialization
' constructor keeps the SerializationInfo, and InternalSetupResource applies it once the
' property's format is set. ReadConfigurationFromDevice and InternalConfigureDevice read and write
' the same raw bytes through file transfer index 6 at PwmStartPosition, so both directions use the
' same offset and byte length.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared


Namespace Configuration.NeuronChip

    <Serializable(), Description("Hardware Output PWM")>
    <LegacyTypeSupported(ResourceType.HardwareOutputPwm)>
    Public Class NeuronChipHardwareOutputPwm
        Inherits ConfigurableResource

        '*******************************************************************************************
        '2.0 : Constants
        '*******************************************************************************************
        Private Const PwmStartPosition As Integer = &HAC '&HAC= 172

        '*******************************************************************************************
        '2.1.1 : Device
        <NonSerialized()> Private m_PwmPeriod As New UnboundConfigurationProperty

        Public ReadOnly Property PwmPeriod() As UnboundConfigurationProperty
            Get
                Return m_PwmPeriod
            End Get
        End Property


        '*******************************************************************************************
        '2.2 : ResourceParameters
        'No Resource Parameter

        '*******************************************************************************************
        '4.0 : Serialized data.
        <NonSerialized()> Private m_SerializedData As SerializationInfo

        '*******************************************************************************************
        '2.4 : Constructors, Destructors
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
            InitializeObjects()
        End Sub

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            InitializeObjects()
            ' The info is only kept here and is read later in InternalSetupResource, after the
            ' property has its format.
            m_SerializedData = info
        End Sub

        '*******************************************************************************************
        '2.5 : ReadConfigurationFromDevice(ByVal platform As Platforms.Platform)
        Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platform)

            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareOutputPwm_ReadConfigurationFromDevice_Reading)

            Try
                Dim ftp As New FileTransfer
                ftp.FileIndex = 6
                ftp.StartPosition = PwmStartPosition
                ' The byte count requested equals the length of the property's current raw value,
                ' so the property must already hold a value in its final format before a read.
                ftp.ReadBufferLength = m_PwmPeriod.RawValue.Length
                CType(platform.Device, LonDevice).ReadFtpFile(ftp)

                Dim lBuf(m_PwmPeriod.RawValue.Length - 1) As Byte
                ' Only that many bytes are copied from the transfer data, so extra returned bytes
                ' are ignored. Array.Copy throws if fewer came back, and that is logged and
                ' rethrown below.
                Array.Copy(ftp.Data, 0, lBuf, 0, m_PwmPeriod.RawValue.Length)

                m_PwmPeriod.RawValue = lBuf

                ' Saves the freshly read value on the property, as setup does after loading or
                ' defaulting it.
                Save()

            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipHardwareOutputPwm_ReadConfigurationFromDevice_ReadFailed)
                ' Rethrown after logging, so the success message below is written only when the
                ' whole read completed.
                Throw
            End Try

            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareOutputPwm_ReadConfigurationFromDevice_ReadSucceeded)
        End Sub

        '*******************************************************************************************
        '2.6 : InitializeObjects()
        Private Sub InitializeObjects()
        End Sub

        '*******************************************************************************************
        '2.8 : SetupResource()
        Protected Overrides Sub InternalSetupResource()

            ' The format is applied first so that the raw bytes or the default value assigned next
            ' are interpreted as SNVT_time_sec.
            m_PwmPeriod.ChangeFormat(New TypeFormatInfo("SNVT_time_sec"))

            If m_SerializedData IsNot Nothing Then
                'This is an existent resource!
                m_PwmPeriod.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("Pwm"))

                ' Cleared so that a later setup call does not reapply stale deserialized bytes
                ' over newer edits.
                m_SerializedData = Nothing
                Save()
            ElseIf IsNew Then
                ' A brand-new resource starts with a period value of 2. An existing,
                ' non-deserialized resource falls through and keeps its current value.
                m_PwmPeriod.Value = &H2
                Save()
            End If

        End Sub

        ''' <summary>
        ''' The platform argument is not used. The result is a new array built from the period's raw
        ''' bytes, and it is the exact payload written to the device.
        ''' </summary>
        Public Function GetBinarySettings(ByVal platform As Platform) As Byte()
            Dim res As New List(Of Byte)
            res.AddRange(m_PwmPeriod.RawValue)
            Return res.ToArray()
        End Function

        Public Overrides Sub Save()
            m_PwmPeriod.Save()
        End Sub

        Public Overrides Sub Cancel()
            m_PwmPeriod.Cancel()
        End Sub

        '*******************************************************************************************
        '2.10 : GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Stored as two hex digits per byte, for example bytes 00 02 become "0002", which
            ' InternalSetupResource converts back.
            info.AddValue("Pwm", NeuronChipSerializer.ConvertByteArrayToHexString(m_PwmPeriod.RawValue))

        End Sub
        '**************************************Methods from IPlatformResource***************************************

        '*******************************************************************************************
        '4.9 : ConfigureDevice() 
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)
            ' When the device is offline nothing is written, no version is recorded and no error
            ' is raised.
            If platform.DeviceIsOnline Then
                NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareOutputPwm_ConfigureDevice_WritingPWM)

                Dim ftp As New FileTransfer
                Try
                    ftp.Data = GetBinarySettings(platform)
                    ftp.FileIndex = 6
                    ftp.StartPosition = PwmStartPosition

                    CType(platform.Device, LonDevice).WriteFtpFile(ftp)
                    ' The resource version is recorded only after the file write returned without
                    ' an exception.
                    ResourceVersionManager.SetResourceVersion(Me, platform)

                    NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipHardwareOutputPwm_ConfigureDevice_SendSucceeded)
                Catch ex As Exception
                    NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipHardwareOutputPwm_ConfigureDevice_SendFailed)
                    Throw
                End Try
            End If
        End Sub
    End Class
End Namespace
