' IP2 variant of the BACnet hardware input block that adds alarm high limit, low limit and
' deadband input ports next to the alarm value port. CreateAlarmInputPorts builds all four ports
' hidden and program-only. UpdateAlarmInputPortsAvailability later switches the program-only flag
' of each port according to the BACnet object type of the bound resource. The string keys used by
' the accessor properties must match the names given when the ports are created, or the lookups
' fail.
Namespace Shapes.Blocks.IP2

  ' IP2 Bacnet hardware input block
  <Serializable(),
   SinglePlatformRequirement("IP2.Bacnet"),
   SinglePlatformRequirement("Template:BacnetHardwareInput")>
  Public Class IP2BacnetHardwareInput
    Inherits IP.BacnetIPHardwareInput

    ' ******************************************************************
    Public Overrides ReadOnly Property ResourceType() As System.Type
      Get
        Return (GetType(Configuration.IP2.IP2BacnetHardwareInputResource))
      End Get
    End Property
    ' *******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property AlarmLowLimitInput As InputPort
      Get
        ' Looks the port up by name, so it only resolves after CreateAlarmInputPorts has added
        ' "AlarmLowLimit".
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
      ' MyBase is not called, so this override alone creates the alarm ports for this type,
      ' including AlarmValue, whose accessor is inherited.
      Me.InputPorts.Add(New InputPort(Me, "AlarmValue", PortType.Double))
      Me.InputPorts.Add(New InputPort(Me, "AlarmHighLimit", PortType.Double))
      Me.InputPorts.Add(New InputPort(Me, "AlarmLowLimit", PortType.Double))
      Me.InputPorts.Add(New InputPort(Me, "AlarmDeadband", PortType.Double))
      ' Every alarm port starts hidden and program-only until a resource's object type is known.
      Me.AlarmValueInput.Visible = False
      Me.AlarmHighLimitInput.Visible = False
      Me.AlarmLowLimitInput.Visible = False
      Me.AlarmDeadbandInput.Visible = False
      ' This initial program-only state holds until UpdateAlarmInputPortsAvailability runs for a
      ' bound resource.
      Me.AlarmValueInput.SetProgramOnly(True)
      Me.AlarmHighLimitInput.SetProgramOnly(True)
      Me.AlarmLowLimitInput.SetProgramOnly(True)
      Me.AlarmDeadbandInput.SetProgramOnly(True)
    End Sub
    ' ******************************************************************
    Public Overrides Function Clone() As Shape
      Dim s As New IP2BacnetHardwareInput
      CopyShapeProperties(s)

      Return (s)
    End Function
    ' ******************************************************************
    Protected Overrides Sub UpdateAlarmInputPortsAvailability(ByVal res As Configuration.IP.BacnetIPHardwareInputResource)
      ' The alarm value port is released only for a BinaryInput object. For example, an
      ' AnalogInput resource makes it program-only while the three limit ports below become
      ' available.
      Me.AlarmValueInput.SetProgramOnly(Not res.ObjectType = Network.Data.Bacnet.ObjectType.BinaryInput)
      ' High limit, low limit and deadband share one rule: they are released only for an
      ' AnalogInput object, and any other object type keeps all three program-only.
      Me.AlarmHighLimitInput.SetProgramOnly(res.ObjectType <> Network.Data.Bacnet.ObjectType.AnalogInput)
      Me.AlarmLowLimitInput.SetProgramOnly(res.ObjectType <> Network.Data.Bacnet.ObjectType.AnalogInput)
      Me.AlarmDeadbandInput.SetProgramOnly(res.ObjectType <> Network.Data.Bacnet.ObjectType.AnalogInput)
    End Sub

  End Class
End Namespace
