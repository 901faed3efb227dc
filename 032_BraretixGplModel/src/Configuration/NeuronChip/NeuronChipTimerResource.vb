' Holds a timer resource's interval unit (second, minute or hour) and moves it between the model
' and a NeuronChip device as two bytes per timer index. Writing encodes the unit with
' GetBinarySettings and sends it through file transfer. Reading fetches two bytes at the index's
' offset and decodes them with the byte-array overload of ReadConfigurationFromDevice. The unit is
' also carried through custom serialization and copied to other timer resources. The device is
' configured when the first user is added to a new or inactive resource.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Lon
Imports NLog

Namespace Configuration.NeuronChip
  <Serializable(), Description("Timer"),
   IncludeInStatistics(True),
   LegacyTypeSupported(ResourceType.Timer)>
  Public Class NeuronChipTimerResource
    Inherits ConfigurableResource
#Region "Constants"
    Public Const TimerConfigurationSize As Integer = 2
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The field is NonSerialized because GetObjectData and SetObjectData write and restore the
    ''' value under the key IntervalType.
    ''' </summary>
    <NonSerialized()> Private m_IntervalType As TimerIntervalType = TimerIntervalType.Second
    Public Property IntervalType() As TimerIntervalType
      Get
        Return m_IntervalType
      End Get
      Set(ByVal Value As TimerIntervalType)
        m_IntervalType = Value
      End Set
    End Property
#End Region
#Region "ctors"
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The two bytes form a big-endian value that ReadConfigurationFromDevice maps back, so Hour
    ''' gives 0E 0F, which reads as &amp;HE0F.
    ''' </summary>
    Public Function GetBinarySettings(ByVal platform As Platform) As Byte()
      Dim list = New List(Of Byte)
      Select Case IntervalType
        Case TimerIntervalType.Second
          list.AddRange(New Byte() {&H0, &H0})
        Case TimerIntervalType.Minute
          list.AddRange(New Byte() {&H0, &H3B})
        Case TimerIntervalType.Hour
          list.AddRange(New Byte() {&HE, &HF})
      End Select
      Return list.ToArray
    End Function
#End Region

#Region "Protected Methods"
    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.GetObjectData(info, context)
      info.AddValue("IntervalType", CInt(m_IntervalType))
    End Sub

    Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
      MyBase.SetObjectData(info)
      Dim nsIntervalType As Object = Nothing
      SerializationTools.TryGetElementInSerializationInfo(info, "IntervalType", nsIntervalType)
      ' The unit can be stored either as its enum name or as its integer value, and both are
      ' accepted.
      If TypeOf (nsIntervalType) Is String Then
        m_IntervalType = CType(CInt(System.Enum.Parse(GetType(TimerIntervalType), CStr(nsIntervalType))), TimerIntervalType)
      Else
        m_IntervalType = CType(CInt(nsIntervalType), TimerIntervalType)
      End If
    End Sub

    Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)

      If platform.DeviceIsOnline Then
        LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipTimerResource_ConfigureDevice_SendingConfig)
        Dim ft = New FileTransfer
        Try
          ft.FileIndex = &HB
          ' Each timer owns two bytes, so timer 3 is written at offset 6.
          ft.StartPosition = Me.Index * 2

          Dim data = GetBinarySettings(platform)
          ft.Data = data
          CType(platform.Device, LonDevice).WriteFtpFile(ft)

          LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipTimerResource_ConfigureDevice_SendSucceeded)
        Catch iEx As Exception
          LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipTimerResource_ConfigureDevice_SendFailed)
          ' The exception is rethrown after logging so that the caller sees the failure.
          Throw
        End Try
      End If
    End Sub
#End Region

#Region "Reading Device"
    Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platform)
      LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipTimerResource_ReadConfigurationFromDevice_Reading)
      Try
        Dim ft = New FileTransfer
        ft.FileIndex = &HA
        ft.StartPosition = 2 * Me.Index
        ' Reads back only this timer's two-byte slot, at offset 2 * Index of file index &HA.
        ft.ReadBufferLength = 2
        CType(platform.Device, LonDevice).ReadFtpFile(ft)

        ReadConfigurationFromDevice(ft.Data)
      Catch iEx As ArgumentOutOfRangeException

      Catch iEx As Exception
        LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipTimerResource_ReadConfigurationFromDevice_ReadFailed)
        Throw
      End Try
      LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipTimerResource_ReadConfigurationFromDevice_ReadSucceeded)
    End Sub

    Public Overloads Sub ReadConfigurationFromDevice(ByVal configuration As Byte())
      ' Bytes 00 3B give &H3B and map to Minute, and any unrecognized value falls back to Second.
      Dim time As Integer = BinaryConverter.ToInt16(configuration, 0, Endianness.BigEndian)
      If time = 0 Then
        IntervalType = TimerIntervalType.Second
      ElseIf time = &H3B Then
        IntervalType = TimerIntervalType.Minute
      ElseIf time = &HE0F Then
        IntervalType = TimerIntervalType.Hour
      Else
        IntervalType = TimerIntervalType.Second
      End If
      Save()
    End Sub

    Public Overrides Sub Save()

    End Sub

    Public Overrides Sub Cancel()

    End Sub

    Protected Overrides Sub OnFirstUserAdded(ByVal user As ResourceUserInfo)
      ' Configures the device asynchronously when the resource is new, or when it is inactive but
      ' attached to a platform.
      If Me.IsNew OrElse (Not Me.Active AndAlso DevicePlatform IsNot Nothing) Then
        ConfigureDeviceAsync(DevicePlatform)
      End If
    End Sub

    Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
      ' Only the interval unit is copied, and only to another timer resource, so other resource
      ' types are left unchanged.
      If TypeOf (resource) Is NeuronChipTimerResource Then
        Dim r = CType(resource, NeuronChipTimerResource)
        r.IntervalType = Me.IntervalType
      End If
    End Sub
#End Region
  End Class
End Namespace
