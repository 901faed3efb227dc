' IP2 variant of the BACnet hardware output block that adds alarm high limit, low limit and
' deadband input ports. Unlike the hardware input block, it creates no alarm value port here.
' CreateAlarmInputPorts adds the three ports hidden and program-only.
' UpdateAlarmInputPortsAvailability releases them only when the bound resource is an AnalogOutput
' object. The accessor properties find the ports by the same names used at creation.
Namespace Shapes.Blocks.IP2

  <Serializable,
   SinglePlatformRequirement("IP2.Bacnet"),
   SinglePlatformRequirement("Template:BacnetHardwareOutput")>
  Public Class IP2BacnetHardwareOutput
    Inherits IP.BacnetIPHardwareOutput


    ' ******************************************************************
    Public Overrides ReadOnly Property ResourceType As Type
      Get
        Return GetType(Configuration.IP2.IP2BacnetHardwareOutputResource)
      End Get
    End Property
    ' *******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property AlarmLowLimitInput As InputPort
      Get
        ' Resolves by name, so it depends on CreateAlarmInputPorts having added "AlarmLowLimit".
        Return Me.InputPorts("AlarmLowLimit")
      End Get
    End Property
    ' *******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property AlarmHighLimitInput As InputPort
      Get
        Return Me.InputPorts("AlarmHighLimit")
      End Get
    End Property
    ' *******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property AlarmDeadbandInput As InputPort
      Get
        Return Me.InputPorts("AlarmDeadband")
      End Get
    End Property
    ' ******************************************************************
    Public Sub New()
      MyBase.New()
    End Sub
    ' ******************************************************************
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub
    ' ******************************************************************
    Protected Overrides Sub CreateAlarmInputPorts()
      ' MyBase is not called, so only these three alarm ports are created for this type. Each
      ' passes the extra constructor arguments shown, with a different number per port.
      Me.InputPorts.Add(New InputPort(Me, "AlarmHighLimit", PortType.Double, False, 10))
      Me.InputPorts.Add(New InputPort(Me, "AlarmLowLimit", PortType.Double, False, 11))
      Me.InputPorts.Add(New InputPort(Me, "AlarmDeadband", PortType.Double, False, 12))
      ' The ports start hidden, so they do not appear on the block until shown elsewhere.
      Me.AlarmHighLimitInput.Visible = False
      Me.AlarmLowLimitInput.Visible = False
      Me.AlarmDeadbandInput.Visible = False
      ' The ports also start program-only, and stay that way until
      ' UpdateAlarmInputPortsAvailability sees an AnalogOutput resource.
      Me.AlarmHighLimitInput.SetProgramOnly(True)
      Me.AlarmLowLimitInput.SetProgramOnly(True)
      Me.AlarmDeadbandInput.SetProgramOnly(True)
    End Sub
    ' ******************************************************************
    Public Overrides Function Clone() As Shape
      Dim s As New IP2BacnetHardwareOutput
      CopyShapeProperties(s)

      Return (s)
    End Function
    ' ******************************************************************
    Protected Overrides Sub UpdateAlarmInputPortsAvailability(res As Configuration.IP.BacnetIPHardwareOutputResource)
      ' All three limit ports follow the same test: an AnalogOutput resource releases them, and
      ' any other object type, such as a binary output, keeps them program-only.
      Me.AlarmHighLimitInput.SetProgramOnly(res.ObjectType <> Network.Data.Bacnet.ObjectType.AnalogOutput)
      Me.AlarmLowLimitInput.SetProgramOnly(res.ObjectType <> Network.Data.Bacnet.ObjectType.AnalogOutput)
      Me.AlarmDeadbandInput.SetProgramOnly(res.ObjectType <> Network.Data.Bacnet.ObjectType.AnalogOutput)
    End Sub

  End Class

End Namespace
