Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack

    ''' <summary>
    ''' Command queue helper class for wireless learn mode
    ''' </summary>    
    Public Class ShortStackWirelessInputManager
        Private Const DebugMessageTagName As String = "DebugMsgOut"
        Private Const AlternateDebugMessageTagName As String = "MT_0"
        ''' <summary>
        ''' Passed as the tag value to both monitor creations, whichever message tag name is found.
        ''' </summary>
        Private Const WirelessMessageTagValue As Int32 = 47
        ''' <summary>
        ''' Written to the device to start learn mode. A received buffer whose first byte has this
        ''' same value is treated as an ESP3 telegram in ParseLearnedData.
        ''' </summary>
        Private Const StartLearnCode As Int32 = 255
        Private Const StopLearnCode As Int32 = 0

        Private m_Platform As ShortStackPlatform
        Private m_Monitor As MessageTagMonitor
        Private m_LearnModeActive As Boolean
        ''' <summary>
        ''' Holds the raw buffer of the last update received, and is Nothing until the first one
        ''' arrives.
        ''' </summary>
        Private m_LearnedData() As Byte
        ''' <summary>
        ''' Keeps its last value until a telegram parses. The parsers overwrite it but never clear
        ''' it.
        ''' </summary>
        Private m_ModuleId As String = "00000000"
        Private m_EquipmentProfile As Int32 = 0
        ''' <summary>
        ''' -255 means no signal strength was read. Only ESP3 telegrams that carry an RSSI byte
        ''' replace it.
        ''' </summary>
        Private m_RSSI As Int16 = -255

#Region "Properties"

        Public ReadOnly Property Platform() As ShortStackPlatform
            Get
                Return m_Platform
            End Get
        End Property

        Public ReadOnly Property LearnedData() As Byte()
            Get
                Return m_LearnedData
            End Get
        End Property

        Public ReadOnly Property ModuleId() As String
            Get
                Return m_ModuleId
            End Get
        End Property

        Public ReadOnly Property EquipmentProfile() As Int32
            Get
                Return m_EquipmentProfile
            End Get
        End Property

        ' Get the RSSI
        Public ReadOnly Property RSSI() As Int16
            Get
                Return m_RSSI
            End Get
        End Property

#End Region

#Region "Events"

        Public Event LearnedDataReceived(sender As Object, e As EventArgs)

#End Region

#Region "Constructor"

        Public Sub New(platform As ShortStackPlatform)
            m_Platform = platform
        End Sub

#End Region

#Region "Public Methods/Functions"

        ''' <summary>
        ''' Start learn mode for wireless sensor reception
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StartLearnMode()
            Try
                ' Restarting while active first detaches the old handler and stops the old
                ' monitor, so only one monitor feeds this object.
                If m_LearnModeActive Then
                    ' Stop learn mode
                    StopLearnMode()
                End If
                ' Start learn mode
                Try                                 ' first try with debug network variable, a 5k firmware version of the ASP feature
                    m_Monitor = CType(Platform.Device, LonDevice).CreateMessageTagMonitor(DebugMessageTagName, WirelessMessageTagValue)
                    m_Monitor.StartMonitoring()
                Catch ex As ArgumentException           ' if does not exist try with new buffer name
                    m_Monitor = CType(Platform.Device, LonDevice).CreateMessageTagMonitor(AlternateDebugMessageTagName, WirelessMessageTagValue)
                    m_Monitor.StartMonitoring()
                End Try
                ' Send learn command                
                Platform.SendPrivateTransferMessage(ExplicitMessageType.Write, PrivateTransferService.LearnCommand, New [Byte]() {StartLearnCode})
                ' The flag is set only once the start command was sent. If sending throws, it
                ' stays False and the monitor is stopped below.
                m_LearnModeActive = True

                ' Start monitoring for incoming wireless telegrams
                AddHandler m_Monitor.UpdateReceived, AddressOf OnPrivateTransferMessageReceived
            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to send the start Learn command to the device. The error was: ")
                If Not m_LearnModeActive AndAlso m_Monitor IsNot Nothing Then
                    m_Monitor.StopMonitoring()
                    m_Monitor = Nothing
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Stop learn mode for wireless sensor reception
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StopLearnMode()
            Try
                ' Calls while inactive do nothing, so stopping twice sends only one stop command.
                ' The flag is cleared before anything that can throw.
                If m_LearnModeActive Then
                    m_LearnModeActive = False

                    RemoveHandler m_Monitor.UpdateReceived, AddressOf OnPrivateTransferMessageReceived
                    m_Monitor.StopMonitoring()
                    m_Monitor = Nothing

                    ' Send stop learn command
                    Platform.SendPrivateTransferMessage(ExplicitMessageType.Write, PrivateTransferService.LearnCommand, New [Byte]() {StopLearnCode})
                End If
            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to send the stop Learn command to the device. The error was: ")
            End Try
        End Sub


        Protected Overridable Sub OnLearnedDataReceived(e As EventArgs)
            RaiseEvent LearnedDataReceived(Me, e)
        End Sub

#End Region

#Region "Private Methods/Functions"

        ''' <summary>
        ''' Each learn session is one-shot: the first update ends it, and the monitor is released
        ''' before parsing.
        ''' </summary>
        Private Sub OnPrivateTransferMessageReceived(sender As Object, e As MessageTagUpdateReceivedEventArgs)
            m_LearnedData = e.RawValue
            ' Clearing the flag here lets the restarts inside the parsers create a new monitor
            ' without calling StopLearnMode on a monitor that is already Nothing.
            m_LearnModeActive = False

            RemoveHandler m_Monitor.UpdateReceived, AddressOf OnPrivateTransferMessageReceived
            m_Monitor.StopMonitoring()
            m_Monitor = Nothing

            ParseLearnedData()
        End Sub

        Private Sub ParseLearnedData()
            ' A telegram that is empty, too short or of an unhandled type restarts learn mode and
            ' raises no event. Listeners therefore see only telegrams that parsed.
            If LearnedData Is Nothing OrElse LearnedData.Length = 0 Then
                ' Invalid data, restart learn mode
                StartLearnMode()
                Exit Sub
            End If
            ' A first byte of 255 selects ESP3, and every other value is treated as ESP2.
            If LearnedData(0) = StartLearnCode Then
                ' ESP3 telegram
                ParseESP3LearnedData()
            Else
                ' ESP2 telegram
                ParseESP2LearnedData()
            End If
        End Sub


        ' ESP2.3 Structure.
        ' Byte | Bit 7 | Bit 6 | Bit 5 | Bit 4 | Bit 3 | Bit 2 | Bit 1 | Bit 0 | Module ID
        ' 0    |                                           Service                                           |    Command | ?
        ' 1    |                                  DB bytes                                     |  Hold  |      0    |    ?
        ' 2    |                  0           |        0       |         0       |         0       |           ID [31-28]                    | *
        ' 3    |                  ID [27-21]                                                     |              0            |       ID [20-19]
        ' 4    |           ID [18-10]                                                                                       |     ID [9-8]
        ' 5    |           ID [7-0]
        Private Sub ParseESP2LearnedData()
            ' Nine bytes guarantee indices 5 to 8, from which every ESP2 parser reads the module
            ' ID.
            If LearnedData.Length < 9 Then
                ' Telegram too short, restart learn mode
                StartLearnMode()
                Exit Sub
            End If
            Select Case LearnedData(0)

            ' Buttons.
                Case 8
                    ParseESP2HRCTelegram()
                    OnLearnedDataReceived(EventArgs.Empty)
                Case 5
                    ParseESP2RPSTelegram()
                    OnLearnedDataReceived(EventArgs.Empty)

            ' Analogs.
                ' 1 Byte Analog Service
                Case 6
                    ' Bit 3 of byte 1 must be clear for the telegram to be accepted; otherwise
                    ' learn mode restarts.
                    If (LearnedData(1) And &H8) = 0 Then
                        ParseESP21BSTelegram()
                        OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        StartLearnMode()
                        Exit Sub
                    End If
                    ' 4 Bytes Analog Service
                Case 7
                    If (LearnedData(1) And &H8) = 0 Then
                        ParseESP24BSTelegram()
                        OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        StartLearnMode()
                        Exit Sub
                    End If
                Case Else
                    StartLearnMode()
                    Exit Sub
            End Select
        End Sub

        ''' <summary>
        ''' Reads bytes 1 to 8. "{0:X8}" gives eight zero-padded upper-case hex digits, so a value
        ''' of 0x0012AB34 becomes "0012AB34". The byte order is BinaryConverter's.
        ''' </summary>
        Private Sub ParseESP24BSTelegram()
            ' Reset Equipment Profile parameter.
            m_EquipmentProfile = 0

            Dim voltage As Int16
            Dim valueA As Int16
            Dim tempVoltage As Byte
            Dim temp As Int16
            Dim valueB As Byte

            ' Check if telegram is a learn mode telegram.
            If (LearnedData(1) And &H80) = &H80 Then
                ' A profile is built only when bit 7 of byte 1 is set; otherwise EquipmentProfile
                ' stays 0.
                voltage = BinaryConverter.ToInt16(New [Byte]() {LearnedData(2), LearnedData(3)})
                valueA = CType(voltage And &H7FF, Int16)
                temp = BinaryConverter.ToInt16(New [Byte]() {LearnedData(3), LearnedData(4)})
                ' Mask &H3F8 followed by a shift of 3 keeps bits 3 to 9 of temp, giving a value
                ' from 0 to 127.
                tempVoltage = CType((temp And &H3F8) >> 3, Byte)
                ' Mask &HFC followed by a shift of 2 keeps the top six bits of byte 4, giving 0 to
                ' 63. For example, &HA4 gives &H29 (41).
                valueB = CType((LearnedData(4) And &HFC) >> 2, Byte)
                ' The first byte is the case value that routed here (7 for ESP2, 165 for ESP3), so
                ' the two formats yield different profile values.
                m_EquipmentProfile = BinaryConverter.ToInt32(New [Byte]() {7, valueB, tempVoltage, 0})
            End If

            ' Parse module ID
            m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New [Byte]() {LearnedData(5), LearnedData(6), LearnedData(7), LearnedData(8)}))
        End Sub

        ''' <summary>
        ''' For 1BS, RPS and HRC telegrams the profile stays 0, and only the module ID from bytes 5
        ''' to 8 is kept.
        ''' </summary>
        Private Sub ParseESP21BSTelegram()
            ' Reset Equipment Profile parameter.
            m_EquipmentProfile = 0

            ' Parse module ID
            m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New [Byte]() {LearnedData(5), LearnedData(6), LearnedData(7), LearnedData(8)}))
        End Sub

        Private Sub ParseESP2RPSTelegram()
            ' Reset Equipment Profile parameter.
            m_EquipmentProfile = 0

            ' Parse module ID
            m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New [Byte]() {LearnedData(5), LearnedData(6), LearnedData(7), LearnedData(8)}))
        End Sub

        Private Sub ParseESP2HRCTelegram()
            ' Reset Equipment Profile parameter.
            m_EquipmentProfile = 0

            ' Parse module ID
            m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New [Byte]() {LearnedData(5), LearnedData(6), LearnedData(7), LearnedData(8)}))
        End Sub

        ' Radio Telegram Structure.
        '|    Byte    |Bit 7|    Bit 6   |   Bit5     |   Bit 4    |   Bit 3    |   Bit 2    |   Bit 1    | Bit 0 |
        '|0                                Synchronization Byte (0x55)                                           |S|
        '|1                                    Data Length                                                            |
        '|2                                                                                                       |
        '|3                              Optional Data Length                                                     |
        '|4                                    Packet Type                                                            |
        '|5                                CRC8H                                                                      |
        '| DLen                                      Packet Type 1 - Radio Telegram                               |
        '| DLen    |                                      Raw Data                                                 |
        '| DLen+1  |                                    Sender ID                                                  |
        '| DLen+2  |                                                                                               |
        '| DLen+3  |                                                                                               |
        '| DLen+4 to                               Data Dependent on Packet Type                                  |
        '| DLen+n-1|                                    Sub Telegram 1-3                                           |
        '|DLen+n    |                                       Dbm                                                     |
        '|DLen+n+1  |                                                                                               |
        '|DLen+n+2-5|                                 Destination ID                                                |
        '|DLen+n+6  |                                                                                               |
        '|DLen+n+6  |                                 Security Level                                                |
        '|DLen+n+7  |                                       CRC8D                                                   |
        '|Hex 0x63                                    Packet Type 2 - Response                                      |
        '| DLen+n-1 |                               Response Type - RET_OK                                           |
        '| DLen+n-1 |                               Response Type - RET_ERROR                                        |

        ' RadioTelegram27Received.WirelessData packet content.
        ' Byte | Bit 7 | Bit 6 | Bit 5 | Bit 4 | Bit 3 | Bit 2 | Bit 1 | Bit 0 | Module ID
        ' 0    |                                           Service                                           |    Command | ?
        ' 1    |                                  DB bytes                                     |  Hold  |      0    |    ?
        ' 2    |                  0           |        0       |         0       |         0       |           ID [31-28]                    | *
        ' 3    |                  ID [27-21]                                                     |              0            |       ID [20-19]
        ' 4    |           ID [18-10]                                                                                       |     ID [9-8]
        ' 5    |           ID [7-0]
        Private Sub ParseESP3LearnedData()
            ' Eleven bytes cover index 10, the last one read by the RPS and 1BS parsers. The 4BS
            ' path needs index 13 and is checked again below.
            If LearnedData.Length < 11 Then
                ' Telegram too short, restart learn mode
                StartLearnMode()
                Exit Sub
            End If
            ' Get DataLength, Autocode, StatusByte and Packet Type.
            Dim dataLength As UInt16 = BinaryConverter.ToUInt16(New [Byte]() {LearnedData(1), LearnedData(2)})
            Dim optionalDataLength As Byte = LearnedData(3)

            ' Compute RSSI value
            m_RSSI = -255

            ' The RSSI byte at 10 + dataLength is read only if it lies inside the buffer and at
            ' least 6 optional bytes were announced. For example, dataLength 7 and byte 17 = 70
            ' give an RSSI of -70. The result always lies between -255 and 0.
            If optionalDataLength >= 6 AndAlso 10 + CInt(dataLength) < LearnedData.Length Then
                m_RSSI = CType(-1 * LearnedData(10 + dataLength), Int16)
            End If

            ' Byte 5 selects the parser: 246 goes to RPS, 213 to 1BS and 165 to 4BS. Anything else
            ' restarts learn mode.
            Dim packedType As Byte = LearnedData(5)

            Select Case packedType
            ' Radio Telegram.
                ' Buttons.
                Case 246
                    ParseESP3RPSTelegram()
                    OnLearnedDataReceived(EventArgs.Empty)
                ' Analogs.
                ' 1 Byte Analog Data
                Case 213
                    If (LearnedData(6) And &H8) = 0 Then
                        ParseESP31BSTelegram()
                        OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        StartLearnMode()
                        Exit Sub
                    End If
                    ' 4 Bytes Analog Data
                Case 165
                    ' Fourteen bytes cover indices 10 to 13, where ParseESP34BSTelegram reads the
                    ' module ID.
                    If (LearnedData(6) And &H8) = 0 AndAlso LearnedData.Length >= 14 Then
                        ParseESP34BSTelegram()
                        OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        StartLearnMode()
                        Exit Sub
                    End If
                Case Else
                    StartLearnMode()
                    Exit Sub
            End Select
        End Sub

        Private Sub ParseESP34BSTelegram()
            ' Reset Equipment Profile parameter.
            m_EquipmentProfile = 0

            Dim voltage As Int16
            Dim valueA As Int16
            Dim tempVoltage As Byte
            Dim temp As Int16
            Dim valueB As Byte

            ' Check if telegram is a learn mode telegram.
            If (LearnedData(6) And &H80) = &H80 Then
                ' The ESP3 fields sit five bytes later than in ESP2: the flag is in byte 6, the
                ' data in bytes 7 to 9 and the ID in bytes 10 to 13.
                voltage = BinaryConverter.ToInt16(New [Byte]() {LearnedData(7), LearnedData(8)})
                valueA = CType(voltage And &H7FF, Int16)
                temp = BinaryConverter.ToInt16(New [Byte]() {LearnedData(8), LearnedData(9)})
                tempVoltage = CType((temp And &H3F8) >> 3, Byte)
                valueB = CType((LearnedData(9) And &HFC) >> 2, Byte)
                m_EquipmentProfile = BinaryConverter.ToInt32(New [Byte]() {165, valueB, tempVoltage, 0})
            End If

            ' Parse module ID
            m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New [Byte]() {LearnedData(10), LearnedData(11), LearnedData(12), LearnedData(13)}))
        End Sub

        ''' <summary>
        ''' The module ID comes from bytes 7 to 10, and the profile stays 0.
        ''' </summary>
        Private Sub ParseESP31BSTelegram()
            ' Reset Equipment Profile parameter.
            m_EquipmentProfile = 0

            ' Parse module ID
            m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New [Byte]() {LearnedData(7), LearnedData(8), LearnedData(9), LearnedData(10)}))
        End Sub

        Private Sub ParseESP3RPSTelegram()
            ' Reset Equipment Profile parameter.
            m_EquipmentProfile = 0

            ' Parse module ID
            m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New [Byte]() {LearnedData(7), LearnedData(8), LearnedData(9), LearnedData(10)}))
        End Sub

#End Region
    End Class
End Namespace
