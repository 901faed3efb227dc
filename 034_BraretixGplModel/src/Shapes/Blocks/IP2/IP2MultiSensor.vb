' IP2 variant of the multi-sensor block that adds hidden motion-sensor status output ports:
' out-of-service, fault and reliability. CreatePorts inserts these ports just before the remote
' space temperature output. The parameterless constructor then gives them boolean and enumeration
' formats. CreateSensorZoneInputPort replaces the base version to add a SensorZone input with an
' extra constructor flag.
Namespace Shapes.Blocks.IP2

  <Serializable, Platforms.PlatformInheritedSurrogate, SinglePlatformRequirement("IP2"), SinglePlatformRequirement("Template:MultiSensor")>
  Public Class IP2MultiSensor
    Inherits IP.IPMultiSensor

    ' ******************************************************************
    Public Overrides ReadOnly Property ResourceType As System.Type
      Get
        Return (GetType(Configuration.IP2.IP2MultiSensorResource))
      End Get
    End Property
    ' ******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property SensorMotionOutOfServiceOutput As OutputPort
      Get
        ' The port is found by the name given in CreatePorts, so it resolves only after
        ' CreatePorts has run.
        Return (Me.OutputPorts("SensorMotionOutOfService"))
      End Get
    End Property
    ' ******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property SensorMotionFaultOutput As OutputPort
      Get
        Return (Me.OutputPorts("SensorMotionFault"))
      End Get
    End Property
    ' ******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property SensorMotionReliabilityOutput As OutputPort
      Get
        Return (Me.OutputPorts("SensorMotionReliability"))
      End Get
    End Property
    ' ******************************************************************
    ''' <summary>
    ''' Bit numbers of fault and out-of-service in the BACnet status flags (in-alarm 0, fault 1, overridden 2, out-of-service 3).
    ''' </summary>
    Public Const StatusFlagsBitNumberFault As Integer = 1
    Public Const StatusFlagsBitNumberOutOfService As Integer = 3
    ' ******************************************************************
    Public Sub New()
      MyBase.New()
      ' The formats are set after MyBase.New returns, which relies on the three ports already
      ' existing at that point. Reliability uses the enumeration format named
      ' "Bacnet.Standard.Reliability".
      Me.SensorMotionReliabilityOutput.Format = Model.CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
      ' Out-of-service and fault are created as Double ports but are displayed with a boolean
      ' format.
      Me.SensorMotionOutOfServiceOutput.Format = New BooleanFormat()
      Me.SensorMotionFaultOutput.Format = New BooleanFormat()
    End Sub
    ' ******************************************************************
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

      MyBase.New(info, context)

    End Sub
    ' ******************************************************************
    Protected Overrides Sub CreatePorts()
      ' The base ports are created first, so RemoteSpaceTempOutput exists to anchor the inserts.
      MyBase.CreatePorts()
      ' Each insert goes at the current index of RemoteSpaceTempOutput and pushes it right, so the
      ' order is kept. For example, with RemoteSpaceTemp at 4, OutOfService lands at 4, Fault at 5
      ' and Reliability at 6, and RemoteSpaceTemp moves to 7.
      Me.OutputPorts.Insert(Me.OutputPorts.IndexOf(Me.RemoteSpaceTempOutput), New OutputPort(Me, "SensorMotionOutOfService", PortType.Double))
      Me.OutputPorts.Insert(Me.OutputPorts.IndexOf(Me.RemoteSpaceTempOutput), New OutputPort(Me, "SensorMotionFault", PortType.Double))
      Me.OutputPorts.Insert(Me.OutputPorts.IndexOf(Me.RemoteSpaceTempOutput), New OutputPort(Me, "SensorMotionReliability", PortType.Double))
      ' The three status outputs start hidden.
      Me.SensorMotionOutOfServiceOutput.Visible = False
      Me.SensorMotionFaultOutput.Visible = False
      Me.SensorMotionReliabilityOutput.Visible = False
    End Sub
    ' ******************************************************************
    Protected Overrides Sub CreateSensorZoneInputPort()
      ' MyBase is not called, so this is the only SensorZone input port for this type, created
      ' with the extra False argument.
      Me.InputPorts.Add(New InputPort(Me, "SensorZone", PortType.Double, False))
    End Sub
    ' ******************************************************************
    Public Overrides Function Clone() As Shape
      ' Clone creates the derived type before copying shape properties, so the copy keeps the
      ' extra motion status ports.
      Dim s As New IP2MultiSensor()
      CopyShapeProperties(s)

      Return (s)
    End Function

  End Class
End Namespace
