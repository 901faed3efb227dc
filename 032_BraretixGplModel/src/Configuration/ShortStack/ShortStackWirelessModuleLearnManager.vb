Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports System.ComponentModel
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Runs learn mode on the module. It opens a monitor on a message tag, sends the start command,
    ''' and parses the first update into DeviceId, EquipmentProfile and RSSI. Telegrams it rejects
    ''' restart learning, so LearnedDataReceived is raised only for accepted ones.
    ''' </summary>
    Public Class ShortStackWirelessModuleLearnManager
        Implements IEnOceanDeviceLearnManager

#Region "Private Constants"

        Private Const DebugMessageTagName As String = "DebugMsgOut"
        Private Const AlternateDebugMessageTagName As String = "MT_0"

        Private Const WirelessMessageTagValue As Integer = 47
        ''' <summary>
        ''' The same value also marks learned data as ESP3 when it is the first byte.
        ''' </summary>
        Private Const StartLearnCode As Integer = &HFF
        Private Const StopLearnCode As Integer = &H0

#End Region

#Region "Private Fields"

        Private m_Platform As ShortStackPlatform
        Private m_Monitor As MessageTagMonitor

        Private m_LearnModeActive As Boolean

        Private m_LearnedData() As Byte

        ''' <summary>
        ''' These values are kept until a telegram is parsed. An RSSI of -255 means the payload
        ''' carried none. ESP2 telegrams carry no RSSI, so ESP2 parsing resets it to -255.
        ''' </summary>
        Private m_ModuleId As String = "00000000"
        Private m_EquipmentProfile As Integer = 0
        Private m_RSSI As Short = -255


#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Gets the platform associated with this manager instance.
        ''' </summary>
        Public ReadOnly Property Platform As ShortStackPlatform
            Get
                Return Me.m_Platform
            End Get
        End Property

        Public ReadOnly Property LearnedData As Byte()
            Get
                Return Me.m_LearnedData
            End Get
        End Property

        Public ReadOnly Property DeviceId As String Implements IEnOceanDeviceLearnManager.DeviceId
            Get
                Return Me.m_ModuleId
            End Get
        End Property

        Public ReadOnly Property EquipmentProfile As Integer Implements IEnOceanDeviceLearnManager.EquipmentProfile
            Get
                Return Me.m_EquipmentProfile
            End Get
        End Property

        Public ReadOnly Property RSSI As Short Implements IEnOceanDeviceLearnManager.RSSI
            Get
                Return Me.m_RSSI
            End Get
        End Property

#End Region

#Region "Public Events"

        Public Event LearnedDataReceived(ByVal sender As Object, ByVal e As System.EventArgs) Implements IEnOceanDeviceLearnManager.LearnedDataReceived

#End Region

#Region "Constructor"

        Public Sub New(ByVal platform As ShortStackPlatform)
            MyBase.New()
            Me.m_Platform = platform
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Starts the learn mode on the wireless module.
        ''' </summary>
        Public Sub StartLearnMode() Implements IEnOceanDeviceLearnManager.StartLearnMode
            ' Failures are logged, not rethrown, so callers never see an exception.
            ' m_LearnModeActive stays False when the monitor or the send fails.
            Try
                ' A restart while active first sends the stop command and drops the old monitor,
                ' so only one handler is attached at a time.
                If Me.m_LearnModeActive Then
                    Me.StopLearnMode()
                End If

                ' Create message tag monitor
                Dim lonService = CType(Me.Platform.Device, INetworkObject).GetService(Of ILonService)()

                ' Only ArgumentException falls back to the alternate tag name. Any other failure
                ' goes to the outer catch.
                Try
                    ' Attempt to create a message tag monitor using the default tag name
                    Me.m_Monitor = lonService.CreateMessageTagMonitor(DebugMessageTagName, WirelessMessageTagValue)
                    Me.m_Monitor.StartMonitoring()
                Catch ex As ArgumentException
                    ' The default tag name didn't exist. Try with the alternate tag name.
                    ' This is needed as long as we don't have our own reserved tag name
                    Me.m_Monitor = lonService.CreateMessageTagMonitor(AlternateDebugMessageTagName, WirelessMessageTagValue)
                    Me.m_Monitor.StartMonitoring()
                End Try


                ' Write the message tag (this fires the private transfer command)
                Me.Platform.SendPrivateTransferMessage(ExplicitMessageType.Write, PrivateTransferService.LearnCommand, New Byte() {StartLearnCode})
                ' This is set only after the send has returned, so StopLearnMode sends a stop only
                ' for a start that went out.
                Me.m_LearnModeActive = True

                ' Add the event handler
                AddHandler Me.m_Monitor.UpdateReceived, AddressOf Me.OnPrivateTransferMessageReceived

            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to send the start Learn command to the device. The error was: ")
                If Not Me.m_LearnModeActive AndAlso Me.m_Monitor IsNot Nothing Then
                    Me.m_Monitor.StopMonitoring()
                    Me.m_Monitor = Nothing
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Stops the learn mode on the wireless module.
        ''' </summary>
        Public Sub StopLearnMode() Implements IEnOceanDeviceLearnManager.StopLearnMode
            Try
                ' This does nothing when inactive, so repeated calls send a single stop command.
                If Me.m_LearnModeActive Then
                    Me.m_LearnModeActive = False

                    RemoveHandler Me.m_Monitor.UpdateReceived, AddressOf Me.OnPrivateTransferMessageReceived

                    Me.m_Monitor.StopMonitoring()
                    Me.m_Monitor = Nothing

                    Me.Platform.SendPrivateTransferMessage(ExplicitMessageType.Write, PrivateTransferService.LearnCommand, New Byte() {StopLearnCode})
                End If
            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to send the stop Learn command to the device. The error was: ")
            End Try
        End Sub

        ''' <summary>
        ''' Raises the LearnedDataReceived event
        ''' </summary>
        Protected Overridable Sub OnLearnedDataReceived(ByVal e As System.EventArgs)
            RaiseEvent LearnedDataReceived(Me, e)
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Only the first update is handled. The flag is cleared and the monitor discarded before
        ''' parsing, so a restart from the parser builds a fresh monitor and sends no stop command.
        ''' </summary>
        Private Sub OnPrivateTransferMessageReceived(ByVal sender As Object, ByVal e As MessageTagUpdateReceivedEventArgs)
            Me.m_LearnedData = e.RawValue
            Me.m_LearnModeActive = False

            ' Remove the event handlers
            RemoveHandler Me.m_Monitor.UpdateReceived, AddressOf Me.OnPrivateTransferMessageReceived

            ' Stop the monitor
            Me.m_Monitor.StopMonitoring()
            Me.m_Monitor = Nothing

            ' Parse the data
            Me.ParseLearnedData()
        End Sub

        Private Sub ParseLearnedData()
            ' The first byte selects the parser: the start-code value means ESP3, any other value
            ' means ESP2.
            If Me.LearnedData Is Nothing OrElse Me.LearnedData.Length = 0 Then
                '' -> No learn data !? continue learning
                Me.StartLearnMode()
            ElseIf Me.LearnedData(0) = StartLearnCode Then
                Me.ParseESP3LearnedData()
            Else
                Me.ParseESP2LearnedData()
            End If
        End Sub

        ''' <summary>
        ''' This needs at least 9 bytes. Only types 8, 5, 6 and 7 are reported, and 6 and 7 only
        ''' when bit 3 of the second byte is clear. Anything else restarts learning without raising
        ''' the event.
        ''' </summary>
        Private Sub ParseESP2LearnedData()
            ' ESP2 telegrams carry no RSSI
            Me.m_RSSI = -255

            ' Evaluate the learn data
            Select Case Me.LearnedData(0)
                Case &H8 ' ESP2 : HRC not encapsulated / ERP1 : 4BS teach-in query not encapsulated
                    Me.ParseESP2HRCTelegram()
                    Me.OnLearnedDataReceived(EventArgs.Empty)
                Case &H5 ' ESP2 : RPS not encapsulated / ERP1 : RPS teach-in query encapsulated
                    Me.ParseESP2RPSTelegram()
                    Me.OnLearnedDataReceived(EventArgs.Empty)
                Case &H6 ' ESP2 : 1BS not encapsulated / ERP1 : 1BS teach-in query not encapsulated
                    If (Me.LearnedData(1) And 8) = 0 Then
                        Me.ParseESP21BSTelegram()
                        Me.OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        Me.StartLearnMode()
                    End If
                Case &H7 ' ESP2 : 4BS not encapsulated / ERP1 : 4BS teach-in query not encapsulated
                    If (Me.LearnedData(1) And 8) = 0 Then
                        Me.ParseESP24BSTelegram()
                        Me.OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        Me.StartLearnMode()
                    End If
                Case Else
                    Me.StartLearnMode()
            End Select
        End Sub

        ''' <summary>
        ''' The profile is filled only when bit 7 of the second byte is set. Otherwise it stays 0
        ''' and only the id is read.
        ''' </summary>
        Private Sub ParseESP24BSTelegram()
            ' Initialize profile
            Me.m_EquipmentProfile = 0

            ' Get teach-in information
            If (Me.LearnedData(1) And &H80) = &H80 Then
                ' -> Learn-mode teach-in !? retrieve the profile
                Dim nToggleData As Short = BinaryConverter.ToInt16(New Byte() {Me.LearnedData(2), Me.LearnedData(3)}) And &H7FF
                Dim nFunc As Byte = (BinaryConverter.ToInt16(New Byte() {Me.LearnedData(3), Me.LearnedData(4)}) And &H3F8) >> 3
                ' The type is the upper six bits of the fifth byte, e.g. &H2C gives &H2C >> 2 =
                ' 11.
                Dim nType As Byte = (Me.LearnedData(4) And &HFC) >> 2
                ' The fixed leading byte is 7 here but &HA5 in the ESP3 path, so the same func and
                ' type give different profile values per path.
                Me.m_EquipmentProfile = BinaryConverter.ToInt32(New Byte() {CByte(7), nType, nFunc, 0})
            End If

            ' Get module ID
            Me.m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {Me.LearnedData(5), Me.LearnedData(6), Me.LearnedData(7), Me.LearnedData(8)}))
        End Sub

        Private Sub ParseESP21BSTelegram()
            ' Initialize profile
            Me.m_EquipmentProfile = 0

            ' Get module ID
            Me.m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {Me.LearnedData(5), Me.LearnedData(6), Me.LearnedData(7), Me.LearnedData(8)}))
        End Sub

        Private Sub ParseESP2RPSTelegram()
            ' Initialize profile
            Me.m_EquipmentProfile = 0

            ' Get module ID
            Me.m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {Me.LearnedData(5), Me.LearnedData(6), Me.LearnedData(7), Me.LearnedData(8)}))
        End Sub

        Private Sub ParseESP2HRCTelegram()
            ' Initialize profile
            Me.m_EquipmentProfile = 0

            ' Get module ID
            Me.m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {Me.LearnedData(5), Me.LearnedData(6), Me.LearnedData(7), Me.LearnedData(8)}))
        End Sub

        ''' <summary>
        ''' Parses the ESP3 learned data.
        ''' </summary>
        Private Sub ParseESP3LearnedData()
            ' Header layout: bytes 1–2 hold the data length, byte 3 the optional length, and byte
            ' 5 the telegram type.
            Dim nDataLength As UShort = BinaryConverter.ToUInt16(New Byte() {Me.LearnedData(1), Me.LearnedData(2)})
            Dim nOptionalLength As Byte = Me.LearnedData(3)

            ' Initialize RSSI
            Me.m_RSSI = -255

            ' Get RSSI (if available)
            If nOptionalLength >= 6 Then
                ' The RSSI byte sits at 10 + data length and is stored negated. A data length of 7
                ' reads index 17, and a byte of 80 gives -80.
                Me.m_RSSI = -1 * Me.LearnedData(10 + nDataLength)
            End If

            ' Evaluate the telegram type
            Select Case Me.LearnedData(5)
                ' VLD, 4BS, UTE and 1BS telegrams
                Case &HD5 ' ESP3 : VLD telegram / ERP1 : 1BS teach-in query not encapsulated
                    If (Me.LearnedData(6) And &H8) = 0 Then
                        Me.ParseESP31BSTelegram()
                        Me.OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        Me.StartLearnMode()
                    End If
                Case &HA5 ' ESP3 : 4BS telegram / ERP1 : 4BS teach-in query not encapsulated
                    If (Me.LearnedData(6) And &H8) = 0 Then
                        Me.ParseESP34BSTelegram()
                        Me.OnLearnedDataReceived(EventArgs.Empty)
                    Else
                        Me.StartLearnMode()
                    End If

                    ' RPS telegram
                Case &HF6 ' ESP3 : rocker switch telegram / ERP1 : RPS teach-in query encapsulated
                    Me.ParseESP3RPSTelegram()
                    Me.OnLearnedDataReceived(EventArgs.Empty)

                Case Else
                    ' There is no learn data, try again
                    Me.StartLearnMode()
            End Select
        End Sub

        ''' <summary>
        ''' This is the ESP2 4BS layout shifted by 5: the status bits are at byte 6, func and type
        ''' in bytes 8–9, and the id in bytes 10–13.
        ''' </summary>
        Private Sub ParseESP34BSTelegram()
            ' Initialize profile
            Me.m_EquipmentProfile = 0

            ' Get teach-in information
            If (Me.LearnedData(6) And &H80) = &H80 Then
                ' -> Learn-mode teach-in !? retrieve the profile
                Dim nToggleData As Short = BinaryConverter.ToInt16(New Byte() {Me.LearnedData(7), Me.LearnedData(8)}) And &H7FF
                Dim nFunc As Byte = (BinaryConverter.ToInt16(New Byte() {Me.LearnedData(8), Me.LearnedData(9)}) And &H3F8) >> 3
                Dim nType As Byte = (Me.LearnedData(9) And &HFC) >> 2
                Me.m_EquipmentProfile = BinaryConverter.ToInt32(New Byte() {CByte(&HA5), nType, nFunc, 0})
            End If

            ' Get module ID
            Me.m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {Me.LearnedData(10), Me.LearnedData(11), Me.LearnedData(12), Me.LearnedData(13)}))
        End Sub

        ''' <summary>
        ''' 1BS and RPS read the id from bytes 7–10 and always leave the profile at 0.
        ''' </summary>
        Private Sub ParseESP31BSTelegram()
            ' Initialize profile
            Me.m_EquipmentProfile = 0

            ' Get module ID
            Me.m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {Me.LearnedData(7), Me.LearnedData(8), Me.LearnedData(9), Me.LearnedData(10)}))
        End Sub

        Private Sub ParseESP3RPSTelegram()
            ' Initialize profile
            Me.m_EquipmentProfile = 0

            ' Get module ID
            Me.m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() {Me.LearnedData(7), Me.LearnedData(8), Me.LearnedData(9), Me.LearnedData(10)}))
        End Sub

#End Region

    End Class

End Namespace
