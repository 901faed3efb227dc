' Runs an EnOcean learn session on a device over BACnet unconfirmed private transfer, using
' service choice 3 both to send the start and stop commands and to receive learned telegrams.
' StartLearnMode creates a filtered monitor, sends the start code and attaches
' OnPrivateTransferMessageReceived. That handler takes the first message, tears the monitor down
' and hands the bytes to ParseLearnedData. Payloads starting with 0xFF are read as ESP3 and all
' others as ESP2, filling DeviceId, EquipmentProfile and RSSI. A supported telegram raises
' LearnedDataReceived; anything else calls StartLearnMode again, so learning continues until a
' usable telegram arrives.
Imports Braretix.Network
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.Bacnet
    Public Class BacnetWirelessDeviceLearnManager
        Implements Common.IEnOceanDeviceLearnManager
        ''' <summary>
        ''' Besides being the start command, this value marks ESP3 payloads: ParseLearnedData
        ''' compares byte 0 of the received data against it.
        ''' </summary>
        Private Const StartLearnCode As Integer = &HFF
        Private Const StopLearnCode As Integer = &H0
        Private m_Device As Data.IDevice
        Private m_Monitor As Data.Bacnet.IUnconfirmedPrivateTransferManager
        ''' <summary>
        ''' Set only after the start command has been sent, and cleared by StopLearnMode and by the
        ''' message handler; StopLearnMode sends the stop command only while it is True.
        ''' </summary>
        Private m_LearnModeActive As Boolean
        ''' <summary>
        ''' Raw payload of the last received message, kept even when parsing rejects it and learning
        ''' restarts.
        ''' </summary>
        Private m_LearnedData() As Byte

        ''' <summary>
        ''' Stays at this default until a telegram is parsed; each successful parse overwrites it
        ''' with eight hex digits.
        ''' </summary>
        Private m_DeviceId As String = "00000000"
        ''' <summary>
        ''' Zero means no profile was decoded; every parse routine resets it to zero before reading
        ''' the telegram.
        ''' </summary>
        Private m_EquipmentProfile As Integer = 0
        ''' <summary>
        ''' -255 means no strength is known. ESP2 telegrams carry none, so ESP2 parsing resets it to
        ''' -255.
        ''' </summary>
        Private m_RSSI As Int16 = -255

        Public Event LearnedDataReceived(ByVal sender As Object, ByVal e As System.EventArgs) Implements IEnOceanDeviceLearnManager.LearnedDataReceived

        Public ReadOnly Property Device As Data.IDevice
            Get
                Device = m_Device
            End Get
        End Property

        Public ReadOnly Property LearnedData As Byte()
            Get
                LearnedData = m_LearnedData
            End Get
        End Property

        Public ReadOnly Property DeviceId As String Implements IEnOceanDeviceLearnManager.DeviceId
            Get
                Return m_DeviceId
            End Get
        End Property

        Public ReadOnly Property EquipmentProfile As Integer Implements IEnOceanDeviceLearnManager.EquipmentProfile
            Get
                Return m_EquipmentProfile
            End Get
        End Property

        Public ReadOnly Property RSSI As Short Implements IEnOceanDeviceLearnManager.RSSI
            Get
                Return m_RSSI
            End Get
        End Property

        Public Sub New(ByVal device As Data.IDevice)
            m_Device = device
        End Sub

        Public Sub StartLearnMode() Implements IEnOceanDeviceLearnManager.StartLearnMode
            ' Lets the Catch block stop a monitor that was started but never reached the active
            ' state, while leaving alone one that failed before Start.
            Dim lMonitorStarted As Boolean = False
            Try
                ' Restarting a running session first sends the stop code, then builds a fresh
                ' monitor and sends the start code again.
                If m_LearnModeActive Then
                    StopLearnMode()
                End If

                Dim bacnetService = Device.GetService(Of Data.Bacnet.Services.IBacnetService)

                ' create the monitor
                m_Monitor = bacnetService.CreateUnconfirmedPrivateTransferManager

                ' monitor only service #3
                m_Monitor.FilterMessages = True
                ' Only service choice 3 messages reach the handler, the same choice used to send
                ' the commands below.
                m_Monitor.ServiceNumbersFilter.Add(Bacnet.Models.eBacUnconfirmedCovNotificationProprietaryServiceChoice.cov_proprietary_service_choice_3)

                ' begin monitoring
                m_Monitor.Start()
                lMonitorStarted = True

                ' send the command "start enocean learn" (= 0xFF)
                Dim requestData(4) As Byte
                ' Five-byte payload: byte 0 is the command code and the bytes from index 1 hold
                ' the local BACnet device id, least significant byte first; StopLearnMode builds
                ' the same layout.
                requestData(0) = StartLearnCode
                BinaryConverter.PutBytes(bacnetService.LocalDeviceId, requestData, 1, Endianness.LittleEndian)
                bacnetService.SendPrivateData(Bacnet.Models.eBacUnconfirmedCovNotificationProprietaryServiceChoice.cov_proprietary_service_choice_3, requestData)

                ' we are monitoring
                m_LearnModeActive = True

                ' begin monitoring
                AddHandler m_Monitor.PrivateTransferMessageReceived, AddressOf OnPrivateTransferMessageReceived
            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to send the start Learn command to the device. The error was: ")
                ' Cleanup applies only when the failure came after Start but before the session
                ' became active; once the flag is set the monitor is left running.
                If lMonitorStarted AndAlso Not m_LearnModeActive AndAlso m_Monitor IsNot Nothing Then
                    m_Monitor.Stop()
                    m_Monitor = Nothing
                End If
            End Try
        End Sub

        Public Sub StopLearnMode() Implements IEnOceanDeviceLearnManager.StopLearnMode
            Try
                If m_LearnModeActive Then
                    ' The flag is cleared first, so even if the stop command fails the session
                    ' counts as ended and a second call does nothing.
                    m_LearnModeActive = False
                    Dim bacnetService = Device.GetService(Of Data.Bacnet.Services.IBacnetService)

                    ' stop monitoring
                    RemoveHandler m_Monitor.PrivateTransferMessageReceived, AddressOf OnPrivateTransferMessageReceived
                    m_Monitor.Stop()
                    m_Monitor = Nothing

                    ' send the command "stop enocean learn" (= 0x00)
                    Dim requestData(4) As Byte
                    requestData(0) = StopLearnCode
                    BinaryConverter.PutBytes(bacnetService.LocalDeviceId, requestData, 1, Endianness.LittleEndian)
                    bacnetService.SendPrivateData(Bacnet.Models.eBacUnconfirmedCovNotificationProprietaryServiceChoice.cov_proprietary_service_choice_3, requestData)
                End If
            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to send the stop Learn command to the device. The error was: ")
            End Try
        End Sub

        ''' <summary>
        ''' Accepts only the first message: it clears the flag, detaches itself and stops the
        ''' monitor directly rather than calling StopLearnMode, so no stop code goes to the device.
        ''' ParseLearnedData then either raises the event or starts a new session.
        ''' </summary>
        Private Sub OnPrivateTransferMessageReceived(ByVal sender As Object, ByVal e As Network.Data.Bacnet.PrivateTransferMessageReceivedEventArgs)

            ' store and parse learned data
            m_LearnedData = e.PrivateData

            ' don't accept anymore learned data
            m_LearnModeActive = False

            ' stop monitoring
            RemoveHandler m_Monitor.PrivateTransferMessageReceived, AddressOf OnPrivateTransferMessageReceived
            m_Monitor.Stop()
            m_Monitor = Nothing

            ParseLearnedData()

        End Sub

        ''' <summary>
        ''' Overridable hook that raises LearnedDataReceived; the parsers call it only after
        ''' DeviceId and EquipmentProfile have been filled.
        ''' </summary>
        Protected Overridable Sub OnLearnedDataReceived(ByVal e As EventArgs)
            RaiseEvent LearnedDataReceived(Me, e)
        End Sub

        Private Sub ParseLearnedData()

            ' An empty or missing payload cannot be parsed, so a new session is started instead.
            If m_LearnedData Is Nothing OrElse m_LearnedData.Length = 0 Then

                StartLearnMode()
                Return
            End If

            If m_LearnedData(0) = StartLearnCode Then
                ParseESP3LearnedData()
                Return
            End If

            ParseESP2LearnedData()

        End Sub

        Private Sub ParseESP2LearnedData()
            ' ESP2 telegrams carry no RSSI
            m_RSSI = -255

            ' The device id is read from indices 5 to 8, so at least nine bytes are required.
            If m_LearnedData.Length < 9 Then
                'telegram n'est pas supporté, nous continuons l'apprentissage
                StartLearnMode()
                Return
            End If

            ' parse specific telegram
            Select Case m_LearnedData(0)

                ' Byte 0 selects the telegram kind; 0x08 and 0x05 are accepted without further
                ' checks.
                Case &H8
                    ParseESP2HRCTelegram()
                    OnLearnedDataReceived(EventArgs.Empty)

                Case &H5
                    ParseESP2RPSTelegram()
                    OnLearnedDataReceived(EventArgs.Empty)
                Case &H6
                    ' For 0x06 and 0x07 telegrams, bit 0x08 of byte 1 must be clear; otherwise the
                    ' telegram is rejected and learning continues.
                    If (m_LearnedData(1) And &H8) = 0 Then 'Data byte 3 - not available
                        ParseESP21BSTelegram()

                        OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        'telegram n'est pas supporté, nous continuons l'apprentissage
                        StartLearnMode()
                    End If
                Case &H7
                    If (m_LearnedData(1) And &H8) = 0 Then 'Data byte 3 - Not available
                        ParseESP24BSTelegram()
                        OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        'telegram n'est pas supporté, nous continuons l'apprentissage
                        StartLearnMode()
                    End If
                Case Else
                    'telegram n'est pas supporté, nous continuons l'apprentissage
                    StartLearnMode()
            End Select

        End Sub

        ''' <summary>
        ''' Decodes a profile only when bit 0x80 of byte 1 is set; otherwise EquipmentProfile stays
        ''' zero and only the device id is filled.
        ''' </summary>
        Private Sub ParseESP24BSTelegram()
            m_EquipmentProfile = 0

            If (m_LearnedData(1) And &H80) = &H80 Then
                Dim lManufacturer = (BinaryConverter.ToInt16(New Byte() {m_LearnedData(2), m_LearnedData(3)}) And &H7FF)

                ' Masking with 0x3F8 and shifting right by 3 leaves at most seven bits, so the
                ' CByte conversion cannot overflow.
                Dim lType = CByte((BinaryConverter.ToInt16(New Byte() {m_LearnedData(3), m_LearnedData(4)}) And &H3F8) >> 3)
                ' Takes the upper six bits of byte 4, for example 0x14 gives (0x14 And 0xFC) >> 2
                ' = 0x05.
                Dim lFunc = CByte((m_LearnedData(4) And &HFC) >> 2)
                ' Packs 0x07, func, type and a zero byte into one integer, so two telegrams with
                ' the same func and type give the same profile value.
                m_EquipmentProfile = BinaryConverter.ToInt32(New Byte() {&H7, lFunc, lType, &H0})
            End If

            ' Bytes 5 to 8 are combined by BinaryConverter.ToUInt32 and printed as eight
            ' upper-case hex digits, for example 0x0185A3F2 becomes "0185A3F2".
            m_DeviceId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {m_LearnedData(5), m_LearnedData(6), m_LearnedData(7), m_LearnedData(8)}))
        End Sub


        ''' <summary>
        ''' The 1BS, RPS and HRC ESP2 telegrams carry no profile data, so these routines only reset
        ''' the profile and read the id from bytes 5 to 8.
        ''' </summary>
        Private Sub ParseESP21BSTelegram()
            m_EquipmentProfile = 0
            m_DeviceId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {m_LearnedData(5), m_LearnedData(6), m_LearnedData(7), m_LearnedData(8)}))
        End Sub

        Private Sub ParseESP2RPSTelegram()
            m_EquipmentProfile = 0
            m_DeviceId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {m_LearnedData(5), m_LearnedData(6), m_LearnedData(7), m_LearnedData(8)}))
        End Sub

        Private Sub ParseESP2HRCTelegram()
            m_EquipmentProfile = 0
            m_DeviceId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {m_LearnedData(5), m_LearnedData(6), m_LearnedData(7), m_LearnedData(8)}))
        End Sub

        Private Sub ParseESP3LearnedData()
            ' The 1BS and RPS ids are read from indices 7 to 10, so at least eleven bytes are
            ' required.
            If m_LearnedData.Length < 11 Then
                StartLearnMode()
                Return
            End If
            Dim lThemoId As UInt16
            lThemoId = BinaryConverter.ToUInt16(New Byte() {m_LearnedData(1), m_LearnedData(2)})
            Dim lSubBlockType As Byte = m_LearnedData(3)
            m_RSSI = -255
            ' The RSSI byte sits past the first ten bytes by the value of bytes 1 and 2. For
            ' example, a value of 3 points to index 13, and 0x4B there gives an RSSI of -75.
            Dim lRssiIndex As Integer = 10 + CInt(lThemoId)
            ' If the sub-block type is below 6 or the index falls outside the payload, RSSI stays
            ' at -255.
            If (lSubBlockType >= &H6) AndAlso lRssiIndex < m_LearnedData.Length Then
                m_RSSI = CType(m_LearnedData(lRssiIndex), Short) * -1
            End If
            ' Byte 5 selects the telegram kind: 0xD5, 0xA5 or 0xF6; any other value restarts
            ' learning.
            Select Case m_LearnedData(5)

                Case &HD5
                    If (m_LearnedData(6) And &H8) = 0 Then 'Data byte 3 - not available
                        ParseESP31BSTelegram()
                        OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        StartLearnMode()
                    End If
                Case &HA5
                    ' The 4BS id is read from indices 10 to 13, so this branch additionally needs
                    ' at least fourteen bytes.
                    If (m_LearnedData(6) And &H8) = 0 AndAlso m_LearnedData.Length >= 14 Then 'Data byte 3 - Not available
                        ParseESP34BSTelegram()
                        OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        StartLearnMode()
                    End If
                Case &HF6
                    ParseESP3RPSTelegram()
                    OnLearnedDataReceived(EventArgs.Empty)
                Case Else
                    StartLearnMode()
            End Select

        End Sub
        Private Sub ParseESP34BSTelegram()
            m_EquipmentProfile = 0
            ' Same decoding as the ESP2 4BS case, shifted by five bytes: the flag is in byte 6,
            ' type comes from bytes 8 and 9, and func from byte 9.
            If (m_LearnedData(6) And &H80) = &H80 Then
                Dim lManufacturer = (BinaryConverter.ToInt16(New Byte() {m_LearnedData(7), m_LearnedData(8)}) And &H7FF)

                Dim lType = CByte((BinaryConverter.ToInt16(New Byte() {m_LearnedData(8), m_LearnedData(9)}) And &H3F8) >> 3)
                Dim lFunc = CByte((m_LearnedData(9) And &HFC) >> 2)

                ' The packed profile starts with 0xA5 here instead of 0x07, so ESP2 and ESP3
                ' learns of the same device type give different values.
                m_EquipmentProfile = BinaryConverter.ToInt32(New Byte() {&HA5, lFunc, lType, &H0})
            End If
            m_DeviceId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {m_LearnedData(10), m_LearnedData(11), m_LearnedData(12), m_LearnedData(13)}))
        End Sub

        Private Sub ParseESP31BSTelegram()
            m_EquipmentProfile = 0
            ' ESP3 1BS and RPS telegrams share this layout, with the id in bytes 7 to 10 and no
            ' profile data.
            m_DeviceId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {m_LearnedData(7), m_LearnedData(8), m_LearnedData(9), m_LearnedData(10)}))
        End Sub


        Private Sub ParseESP3RPSTelegram()
            m_EquipmentProfile = 0
            m_DeviceId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {m_LearnedData(7), m_LearnedData(8), m_LearnedData(9), m_LearnedData(10)}))
        End Sub

    End Class
End Namespace
