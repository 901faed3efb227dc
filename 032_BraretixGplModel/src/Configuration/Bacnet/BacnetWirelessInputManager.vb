Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet

  ''' <summary>
  ''' Runs one learn session on a BACnet device over private transfers. It decodes the first reply
  ''' into a module ID, an equipment profile and an RSSI, and raises LearnedDataReceived. Rejected
  ''' replies put the device back into learn mode.
  ''' </summary>
  Public Class BacnetWirelessInputManager

    Private Const StartLearnCode As Integer = 255
    Private Const StopLearnCode As Integer = 0

    Private m_Device As BacnetDevice
    Private m_Monitor As UnconfirmedPrivateTransferManager
    Private m_LearnModeActive As Boolean
    Private m_LearnedData As Byte()
    'the Learn Data Format is taken from DC0038
    '(User Friendly version)
    'DATA0 & DATA1 are the RSSI
    'DATA2 & DATA3 depends on the type of Output (EnOcean specification)
    'ESP2 Switch RPS = DATA2 & 0x0F
    'ESP2 Switch 1BS = DATA2 & 0x0C
    'ESP2 Switch 4BS = DATA2 & 0x03
    'DATA4..7 depends on the type of Output (EnOcean specification)
    'ESP2 Switch RPS : 
    '    Bit0 = Second Action
    '    Bit1-7 = Transmitter ID
    'ESP2 Switch 1BS, ESP2 SWitch 4BS :
    '    Bit0-7 = Transmitter ID

    Private m_ModuleId As String = "00000000"
    Private m_EquipmentProfile As Integer = 0
    ''' <summary>
    ''' -255 means no signal strength was read from the telegram.
    ''' </summary>
    Private m_RSSI As Short = -255

#Region " Properties "

    Public ReadOnly Property Device() As BacnetDevice
      Get
        Return m_Device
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

    Public ReadOnly Property EquipmentProfile As Integer
      Get
        Return m_EquipmentProfile
      End Get
    End Property

    Public ReadOnly Property RSSI As Short
      Get
        Return m_RSSI
      End Get
    End Property

#End Region

    Public Sub New(device As BacnetDevice)
      m_Device = device
    End Sub

    Public Sub StartLearnMode()
      Try
        ' Restarting while active first sends the stop command and releases the old monitor.
        If m_LearnModeActive Then
          StopLearnMode()
        End If
        m_Monitor = New UnconfirmedPrivateTransferManager(Device.ObjectServer, 0, Device.Network.Handle, Device.Handle)
        m_Monitor.FilterMessages = True
        ' Service number 3 matches the service used by SendPrivateData below, so the monitor sees
        ' only learn replies.
        m_Monitor.ServiceNumbersFilter.Add(3)
        m_Monitor.Start()
        ' The payload is five bytes: the start or stop code at index 0, then the local device ID
        ' written from index 1.
        Dim data As Byte() = New Byte(4) {}
        data(0) = StartLearnCode
        BinaryConverter.PutBytes(Device.Network.LocalDeviceId, data, 1)
        Device.SendPrivateData(3, data)
        m_LearnModeActive = True
        ' The handler is attached only after the start command has been sent without an exception.
        AddHandler m_Monitor.PrivateTransferMessageReceived, AddressOf OnPrivateTransferMessageReceived
      Catch ex As Exception
        ErrorManager.LogError(ex, "Unable to send the start Learn command to the device. The error was: ")
        If Not m_LearnModeActive AndAlso m_Monitor IsNot Nothing Then
          m_Monitor.Stop()
          m_Monitor = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' This only acts while a learn session is active. Once a telegram has arrived, the flag is
    ''' already cleared and no stop command is sent.
    ''' </summary>
    Public Sub StopLearnMode()
      Try
        If m_LearnModeActive Then
          m_LearnModeActive = False
          RemoveHandler m_Monitor.PrivateTransferMessageReceived, AddressOf OnPrivateTransferMessageReceived
          m_Monitor.Stop()
          m_Monitor = Nothing

          Dim data As Byte() = New Byte(4) {}
          data(0) = StopLearnCode
          BinaryConverter.PutBytes(Device.Network.LocalDeviceId, data, 1)
          Device.SendPrivateData(3, data)
        End If
      Catch ex As Exception
        ErrorManager.LogError(ex, "Unable to send the stop Learn command to the device. The error was: ")
      End Try
    End Sub

#Region " Events "

    ''' <summary>
    ''' Raised only after ModuleId and EquipmentProfile have been set from a telegram that was
    ''' accepted.
    ''' </summary>
    Public Event LearnedDataReceived(sender As Object, e As EventArgs)

    'We receive a learn mode telegram
    Private Sub OnPrivateTransferMessageReceived(sender As Object, e As PrivateTransferMessageReceivedEventArgs)
      ' The monitor is stopped before parsing, so each learn session takes one telegram. Parsing
      ' then either raises LearnedDataReceived or restarts learn mode through StartLearnMode.
      m_LearnedData = e.PrivateData

      ' With the flag cleared, a later StopLearnMode sends no stop command, and the restart from
      ' ParseLearnedData does not call StopLearnMode again.
      m_LearnModeActive = False
      RemoveHandler m_Monitor.PrivateTransferMessageReceived, AddressOf OnPrivateTransferMessageReceived
      m_Monitor.Stop()
      m_Monitor = Nothing

      ParseLearnedData()
    End Sub

#End Region

#Region " Private Methods "

    Protected Overridable Sub OnLearnedDataReceived(e As EventArgs)
      RaiseEvent LearnedDataReceived(Me, e)
    End Sub

    Private Sub ParseLearnedData()
      ' Missing or empty data never raises the event. Learn mode restarts instead.
      If LearnedData Is Nothing OrElse LearnedData.Length = 0 Then
        StartLearnMode()
        Return
      End If

      ' A first byte of 255 marks an ESP3 frame. Any other value is read as an ESP2 EEP type (5 to
      ' 8).
      If LearnedData(0) = StartLearnCode Then
        'Call to ESP3 Parsing Method
        ParseESP3LearnedData()
      Else
        'Call to ESP2 Parsing Method
        ParseESP2LearnedData()
      End If
    End Sub

#Region "ESP2_Telegram"

    Private Sub ParseESP2LearnedData()
      ' for ESP3 telegram VDC
      'DATA_[0] : EEP type
      'DATA_[1] : telegram type V = This parameter specifies the direction of the device
      'using this transceiver module.
      '0 = Device is 1BS Sensor

      If LearnedData.Length < 9 Then
        StartLearnMode()
        Return
      End If

      Select Case LearnedData(0)
        Case 8  'EEP type = HRC and VDC
          ' telegram type : V = 0 Switch HRC [FF_FF_FF_FF] or V=7 Car key/access card[FF_YY_YY_YY]
          ParseESP2HRCTelegram()
          OnLearnedDataReceived(EventArgs.Empty)

        Case 5  'EEP Type = RPS
          ParseESP2RPSTelegram()
          OnLearnedDataReceived(EventArgs.Empty)
        Case 6  'EEP Type = 1BS
          ' Only telegrams with bit 3 (&H8) clear are parsed. Any other telegram sends the
          ' controller back into learn mode.
          If (LearnedData(1) And &H8) = 0 Then
            ParseESP21BSTelegram()
            OnLearnedDataReceived(EventArgs.Empty)
          Else
            StartLearnMode()
          End If
        Case 7
          If (LearnedData(1) And &H8) = 0 Then
            ParseESP24BSTelegram()
            OnLearnedDataReceived(EventArgs.Empty)
            'We don't support the teach-in telegram
          Else
            StartLearnMode()
          End If
        Case Else
          StartLearnMode()
      End Select
    End Sub

    Private Sub ParseESP24BSTelegram()
      ' DATA_[2] and DATA_[3] are for the 4BS telegram
      ' DATA_[2] :  DATA Byte 3
      ' DATA_[3] :  DATA Byte 2
      ' DATA_[4] :  DATA Byte 1
      ' DATA_[5] :  DATA Byte 0: CV bit=Contact value and UF = User definable
      '    data_byte3 bit 1 : Teach-in telegram (CV=0 TI[0/1],UF[0/1])
      '    data_byte3 bit 0 : 4BS_CV (CV = Contact Value)
      m_EquipmentProfile = 0

      Dim message_data As Int16
      Dim _4rocker As Int16
      Dim message_ID As Byte
      Dim _8rocker As Int16
      Dim message_parameter As Byte

      ' The profile is computed only when bit 7 of LearnedData(1) is set. Otherwise it stays 0.
      If (LearnedData(1) And &H80) = &H80 Then

        'Manage the 4 rocker
        'Data_Byte2 & Data_Byte1 : 4 rockers
        'bit0-bit1 = Rocker A
        'bit2-bit3 = Rocker B
        'bit4-bit5 = Rocker C
        'bit6-bit7 = Rocker D
        _4rocker = BinaryConverter.ToInt16(New Byte() {LearnedData(2), LearnedData(3)})
        message_data = _4rocker And &H7FF 'Ox7FF = 0111- 1111 - 1111

        'Manage 8 rockers
        'Data_Byte1 & Data_Byte0 : 8 rockers
        'bit0 = Second Action
        'bit1-bit2-bit3-bit4-bit5-bit6 = Transmitter ID
        'bit7 = T21
        _8rocker = BinaryConverter.ToInt16(New Byte() {LearnedData(3), LearnedData(4)})
        message_parameter = (_8rocker And &H3F8) >> 3

        message_ID = (LearnedData(4) And &HFC) >> 2
        'Calculate the equipment Profile = sender4BS + data (RORG + RPS-ID + Channel MOT)
        m_EquipmentProfile = BinaryConverter.ToInt32(New Byte() { _
                                                     &H7, _
                                                     message_ID, _
                                                     message_parameter, _
                                                     0})
      End If

      ' Formatted as eight upper-case hex digits, zero-padded.
      m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() { _
                                 LearnedData(5), _
                                 LearnedData(6), _
                                 LearnedData(7), _
                                 LearnedData(8)}))
    End Sub

    Private Sub ParseESP21BSTelegram()
      ' DATA_[2] and DATA_[3] are for 1BS telegram
      ' DATA_[2]  :  DATA Byte 2
      ' DATA_[3] :  DATA Byte 1
      ' DATA_[4] :  DATA Byte 0 contains the LRN bit : 
      ' if LRN == 0 => the data only contains a confirmation that the data has been properly learned
      'bit0 : LRN-type
      '       IF LRN-type = 1 then data contains EEP Info
      '       else (LRN-type = 0) then data is only LRN confirmation
      m_EquipmentProfile = 0

      m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() { _
                                 LearnedData(5), _
                                 LearnedData(6), _
                                 LearnedData(7), _
                                 LearnedData(8)}))
    End Sub

    Private Sub ParseESP2RPSTelegram()
      ' DATA_[2] = Unused for RPS telegram
      ' DATA_[3] = Unused for RPS telegram
      '  DATA_[4] :  DATA Byte 0 contains the LRN bit : 
      ' if LRN == 0 => the data only contains a confirmation that the data has been properly learned

      m_EquipmentProfile = 0

      m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() { _
                                 LearnedData(5), _
                                 LearnedData(6), _
                                 LearnedData(7), _
                                 LearnedData(8)}))
    End Sub

    Private Sub ParseESP2HRCTelegram()
      m_EquipmentProfile = 0

      m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() { _
                                 LearnedData(5), _
                                 LearnedData(6), _
                                 LearnedData(7), _
                                 LearnedData(8)}))
    End Sub

#End Region

#Region "ESP3_Telegram"
    Private Sub ParseESP3LearnedData()
      'Data[0] = StartLearn_Code (255)
      'Data[1] & Data[2] = Data Length Byte 1 & Data Length Byte 0 (Length of DATA_[ ] field of radio telegram)
      'Data[3] = Optional Length (Length of OPTIONAL_[ ] field of radio)
      'Data[4] = Packet Type (6 = Learnmode telegram)
      'Data[5] = EEP-Type (RORG) 
      'Data_[0..3] = Additional Telegram Data
      'Data[6..9] = Sender ID
      'Data[10] = Optional Byte 0 (Subtelegram Number (if there are more messages to send))
      'Data[11..14] = Optional Byte 1..4 (DestinationID)
      'Data[15] = Optional Byte 5 = dBm value of "Received Signal Strenght Indication" 'we use Optionnal byte 5
      'Data[16] = Optional Byte 6 (Security Level byte)

      If LearnedData.Length < 11 Then
        StartLearnMode()
        Return
      End If

      Dim Data_Length As UShort
      Data_Length = BinaryConverter.ToUInt16(New Byte() { _
                                             LearnedData(1), _
                                             LearnedData(2)})

      Dim Option_Length As Byte

      'retrieve the WirelessStrength
      Option_Length = LearnedData(3) 'How many bytes do we have?
      ' Reset here so an RSSI from an earlier ESP3 telegram does not carry over.
      m_RSSI = -255
      ' Optional byte 5 sits at 10 + Data_Length: five header bytes (indexes 0..4), then
      ' Data_Length data bytes, then optional bytes 0..5. With Data_Length = 7 the RSSI is read
      ' from index 17. Both the option length and the array length are checked so that index
      ' exists; otherwise RSSI stays at -255.
      If Option_Length >= 6 AndAlso 6 + 4 + CInt(Data_Length) < LearnedData.Length Then
        ' The raw byte is the dBm magnitude, so a byte of 70 gives an RSSI of -70. The range is 0
        ' to -255.
        m_RSSI = -1 * LearnedData(6 + 4 + Data_Length) 'we need the option length also
      End If

      Select Case LearnedData(5)
        Case &HF6 'RPS 0xF6
          ParseESP3RPSTelegram()
          OnLearnedDataReceived(EventArgs.Empty)

        Case &HD5 ' 1BS 0xD5
          ' From EnOcean Specification: Learn bit (0 = teach-in telegram, 1= information telegram)

          If (LearnedData(6) And &H8) = 0 Then
            ParseESP31BSTelegram()
            OnLearnedDataReceived(EventArgs.Empty)
          Else
            StartLearnMode()
          End If

        Case &HA5
          ' The 4BS module ID is read from indexes 10..13, so at least 14 bytes are required.
          If LearnedData.Length >= 14 AndAlso (LearnedData(6) And &H8) = 0 Then
            ParseESP34BSTelegram()
            OnLearnedDataReceived(EventArgs.Empty)
          Else
            StartLearnMode()
          End If

        Case Else
          StartLearnMode()
      End Select
    End Sub

    Private Sub ParseESP34BSTelegram()
      m_EquipmentProfile = 0

      Dim message_data As Int16
      Dim message_Parameter1 As Byte
      Dim message_ID As Byte
      Dim message_Parameter2 As Byte
      Dim message_Parameter3 As Int16

      ' The profile is decoded only when bit 7 of the first data byte is set. Otherwise it stays
      ' 0.
      If (LearnedData(6) And &H80) = &H80 Then
        'Manage the telegrams
        'Data_Byte2, Data_Byte1 & Data_Byte0 : 24 bits
        message_Parameter3 = BinaryConverter.ToInt16(New Byte() { _
                                                     LearnedData(7), _
                                                     LearnedData(8)})
        message_data = message_Parameter3 And &H7FF 'Ox7FF = 0111- 1111 - 1111

        'Manage the additionnal parameters
        'Data_Byte1 & Data_Byte0 : parameter 3
        'bit0 = reserved bit = 0 (T2)
        'bit1 = learn bit (1= Telegram, 0= Teach-in telegram)
        'bit2 = reserved bit = 0
        'bit3-4-5-6-7-8 (EEP_FUNC) = Equipment Profile F
        'bit9-10-11 (EEP_TYPE) = Equipment Profile T
        'bit12-13-14-15 (MOT) = Equipment Profile M

        Dim Parameter3 As Int16 = BinaryConverter.ToInt16(New Byte() { _
                                                          LearnedData(8), _
                                                          LearnedData(9)})

        ' Masking with &H3F8 and shifting by 3 keeps bits 3..9, a value from 0 to 127, so it fits
        ' in a Byte.
        message_Parameter2 = (Parameter3 And &H3F8) >> 3

        ' Bits 2..7 of the byte shifted down give 0 to 63. For example, &H14 gives 5.
        message_ID = (LearnedData(9) And &HFC) >> 2
        ' This packs the bytes the same way GetEquipmentProfileValue packs an "eep" attribute, so
        ' the result can be looked up with GetWirelessSensor(Integer). For example, RORG &HA5, ID
        ' 2 and parameter 5 match a catalogue entry "A5-02-05".
        m_EquipmentProfile = BinaryConverter.ToInt32(New Byte() { _
                                                     &HA5, _
                                                     message_ID, _
                                                     message_Parameter2, _
                                                     0})
      End If
      m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() { _
                                 LearnedData(10), _
                                 LearnedData(11), _
                                 LearnedData(12), _
                                 LearnedData(13)}))
    End Sub

    Private Sub ParseESP31BSTelegram()
      m_EquipmentProfile = 0

      m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() { _
                                 LearnedData(7), _
                                 LearnedData(8), _
                                 LearnedData(9), _
                                 LearnedData(10)}))
    End Sub

    Private Sub ParseESP3RPSTelegram()
      m_EquipmentProfile = 0

      m_ModuleId = String.Format("{0:X8}", BinaryConverter.ToUInt32(New Byte() { _
                                 LearnedData(7), _
                                 LearnedData(8), _
                                 LearnedData(9), _
                                 LearnedData(10)}))
    End Sub
#End Region

#End Region

  End Class

  ''' <summary>
  ''' A node in the sensor catalogue tree read from WirelessSensorGroup elements. ParentGroup is
  ''' Nothing for the root.
  ''' </summary>
  Public Class BacnetWirelessSensorGroupInfo

    Private m_ParentGroup As BacnetWirelessSensorGroupInfo
    Private m_Groups As List(Of BacnetWirelessSensorGroupInfo)
    Private m_Sensors As List(Of BacnetWirelessSensorInfo)
    Private m_Name As String

#Region " Properties "

    Public ReadOnly Property ParentGroup As BacnetWirelessSensorGroupInfo
      Get
        Return m_ParentGroup
      End Get
    End Property

    Public ReadOnly Property Groups As List(Of BacnetWirelessSensorGroupInfo)
      Get
        Return m_Groups
      End Get
    End Property

    Public ReadOnly Property Sensors As List(Of BacnetWirelessSensorInfo)
      Get
        Return m_Sensors
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return m_Name
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Creates a root group with no parent and an empty name.
    ''' </summary>
    Public Sub New()
      m_Groups = New List(Of BacnetWirelessSensorGroupInfo)
      m_Sensors = New List(Of BacnetWirelessSensorInfo)
      m_Name = String.Empty
    End Sub

    ''' <summary>
    ''' Builds the tree recursively from direct child elements. Subgroups are built before this
    ''' group's sensors.
    ''' </summary>
    Public Sub New(parentGroup As BacnetWirelessSensorGroupInfo, node As Xml.XmlNode)
      m_Groups = New List(Of BacnetWirelessSensorGroupInfo)
      m_Sensors = New List(Of BacnetWirelessSensorInfo)
      m_ParentGroup = parentGroup
      m_Name = Braretix.Shared.Xml.XmlTools.GetAttributeValue("name", node, String.Empty)
      For Each groupNode As Xml.XmlNode In node.SelectNodes("WirelessSensorGroup")
        Dim group As New BacnetWirelessSensorGroupInfo(Me, groupNode)
        m_Groups.Add(group)
      Next
      For Each sensorNode As Xml.XmlNode In node.SelectNodes("WirelessSensor")
        Dim sensor As New BacnetWirelessSensorInfo(Me, sensorNode)
        m_Sensors.Add(sensor)
      Next
    End Sub

    ''' <summary>
    ''' The search is depth-first: this group's own sensors come before its subgroups. The first
    ''' match wins when profiles repeat, and Nothing is returned when none match.
    ''' </summary>
    Public Function GetWirelessSensor(equipmentProfile As String) As BacnetWirelessSensorInfo
      For Each sensor As BacnetWirelessSensorInfo In Sensors
        If sensor.EquipmentProfile = equipmentProfile Then
          Return sensor
        End If
      Next
      For Each group As BacnetWirelessSensorGroupInfo In Groups
        Dim sensor As BacnetWirelessSensorInfo = group.GetWirelessSensor(equipmentProfile)
        If sensor IsNot Nothing Then
          Return sensor
        End If
      Next
      Return Nothing
    End Function

    ''' <summary>
    ''' Same search order as the String overload, comparing the packed integer value instead.
    ''' </summary>
    Public Function GetWirelessSensor(equipmentProfileValue As Integer) As BacnetWirelessSensorInfo
      For Each sensor As BacnetWirelessSensorInfo In Sensors
        If sensor.EquipmentProfileValue = equipmentProfileValue Then
          Return sensor
        End If
      Next
      For Each group As BacnetWirelessSensorGroupInfo In Groups
        Dim sensor As BacnetWirelessSensorInfo = group.GetWirelessSensor(equipmentProfileValue)
        If sensor IsNot Nothing Then
          Return sensor
        End If
      Next
      Return Nothing
    End Function
  End Class

  ''' <summary>
  ''' A catalogue sensor read from a WirelessSensor element. EquipmentProfileValue is the packed
  ''' integer form of the "eep" attribute.
  ''' </summary>
  Public Class BacnetWirelessSensorInfo

    Private m_Group As BacnetWirelessSensorGroupInfo
    Private m_WirelessSensorProperties As List(Of BacnetWirelessSensorPropertyInfo)
    Private m_WirelessSensorInputs As List(Of BacnetWirelessSensorInputInfo)
    Private m_EquipmentProfile As String
    Private m_EquipmentProfileValue As Integer
    Private m_Name As String

#Region " Properties "

    Public ReadOnly Property Group As BacnetWirelessSensorGroupInfo
      Get
        Return m_Group
      End Get
    End Property

    Public ReadOnly Property WirelessSensorProperties As List(Of BacnetWirelessSensorPropertyInfo)
      Get
        Return m_WirelessSensorProperties
      End Get
    End Property

    Public ReadOnly Property WirelessSensorInputs As List(Of BacnetWirelessSensorInputInfo)
      Get
        Return m_WirelessSensorInputs
      End Get
    End Property

    Public ReadOnly Property EquipmentProfile As String
      Get
        Return m_EquipmentProfile
      End Get
    End Property

    Public ReadOnly Property EquipmentProfileValue As Integer
      Get
        Return m_EquipmentProfileValue
      End Get
    End Property

    Public ReadOnly Property Name() As String
      Get
        Return m_Name
      End Get
    End Property

#End Region

    Public Sub New(group As BacnetWirelessSensorGroupInfo, node As Xml.XmlNode)
      m_WirelessSensorProperties = New List(Of BacnetWirelessSensorPropertyInfo)
      m_WirelessSensorInputs = New List(Of BacnetWirelessSensorInputInfo)
      m_Group = group
      m_Name = Braretix.Shared.Xml.XmlTools.GetAttributeValue("name", node, String.Empty)
      ' A missing eep attribute falls back to "00-00-00", so GetEquipmentProfileValue below always
      ' gets three parts.
      m_EquipmentProfile = Braretix.Shared.Xml.XmlTools.GetAttributeValue("eep", node, "00-00-00")
      m_EquipmentProfileValue = GetEquipmentProfileValue(m_EquipmentProfile)
      For Each inputNode As Xml.XmlNode In node.SelectNodes("Input")
        m_WirelessSensorInputs.Add(New BacnetWirelessSensorInputInfo(inputNode))
      Next
      For Each propertyNode As Xml.XmlNode In node.SelectNodes("UserProperty|SystemProperty")
        Dim property_ As New BacnetWirelessSensorPropertyInfo(propertyNode)
        ' Inputs are read before properties, so a property's RepeatNode can mark an input. Only
        ' the first input whose name matches, ignoring case, is flagged.
        If Not String.IsNullOrEmpty(property_.RepeatNode) Then
          'Force the repeated input to be repeated
          For Each input As BacnetWirelessSensorInputInfo In m_WirelessSensorInputs
            If String.Equals(input.Name, property_.RepeatNode, StringComparison.InvariantCultureIgnoreCase) Then
              input.IsRepeated = True
              Exit For
            End If
          Next
        End If
        m_WirelessSensorProperties.Add(property_)
      Next
    End Sub

    ''' <summary>
    ''' The value must have at least three hex parts separated by "-". Fewer parts throw
    ''' IndexOutOfRangeException, non-hex parts throw FormatException, and extra parts are ignored.
    ''' </summary>
    Public Shared Function GetEquipmentProfileValue(value As String) As Integer
      Dim bytes As String() = value.Split(New [Char]() {"-"c})
      Return BinaryConverter.ToInt32(New Byte() { _
                                                Convert.ToByte(bytes(0), 16), _
                                                Convert.ToByte(bytes(1), 16), _
                                                Convert.ToByte(bytes(2), 16), _
                                                0})
    End Function

    ''' <summary>
    ''' Only the first three bytes are formatted, so the fourth byte of the value is dropped.
    ''' </summary>
    Public Shared Function GetEquipmentProfile(value As Integer) As String
      Dim bytes As Byte() = BinaryConverter.GetBytes(value)
      Return String.Format("{0:X2}-{1:X2}-{2:X2}", bytes(0), bytes(1), bytes(2))
    End Function
  End Class

  ''' <summary>
  ''' An input of a catalogue sensor. IsRepeated is set by the owning sensor when one of its
  ''' properties names this input in RepeatNode.
  ''' </summary>
  Public Class BacnetWirelessSensorInputInfo

    Private m_WirelessSensorProperties As List(Of BacnetWirelessSensorPropertyInfo)
    Private m_Id As Integer
    Private m_Name As String
    Private m_IsRepeated As Boolean

#Region " Properties "

    Public ReadOnly Property WirelessSensorProperties As List(Of BacnetWirelessSensorPropertyInfo)
      Get
        Return m_WirelessSensorProperties
      End Get
    End Property

    Public ReadOnly Property Id As Integer
      Get
        Return m_Id
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return m_Name
      End Get
    End Property

    Public Property IsRepeated As Boolean
      Get
        Return m_IsRepeated
      End Get
      Set(value As Boolean)
        m_IsRepeated = value
      End Set
    End Property

#End Region

    Public Sub New(node As Xml.XmlNode)
      m_WirelessSensorProperties = New List(Of BacnetWirelessSensorPropertyInfo)
      ' The id defaults to 1 when the attribute is missing. A non-numeric id throws from CInt.
      m_Id = CInt(Braretix.Shared.Xml.XmlTools.GetAttributeValue("id", node, "1"))
      m_Name = Braretix.Shared.Xml.XmlTools.GetAttributeValue("name", node, String.Empty)
      Dim propertyNodes As Xml.XmlNodeList = node.SelectNodes("UserProperty|SystemProperty")
      For Each propertyNode As Xml.XmlNode In propertyNodes
        m_WirelessSensorProperties.Add(New BacnetWirelessSensorPropertyInfo(propertyNode))
      Next
    End Sub
  End Class

End Namespace
