' Models a PID loop block for BACnet whose identity comes from a limited resource of type
' BacnetPidResource, selected through the Index property. The block exposes fourteen numeric
' inputs and seven numeric outputs, all built by CreatePorts, which both constructors call. The
' typed port accessors find their ports by the same string keys CreatePorts uses, so renaming a
' port means changing both places. The name shown for the block depends on whether it sits in a
' document with a resolved resource. Clone builds a new block through the parameterless
' constructor, which gives the copy its ports and formats, and then copies the shape properties
' onto it.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.Bacnet

  ''' <summary>
  ''' This block represents the bacnet component PID Loop.
  ''' http://desigo.sbt.siemens.com/4_Devices/BACnet%20Object%20Library/pid.htm
  ''' </summary>
  <System.Serializable()> _
  <SinglePlatformRequirement("Bacnet")> _
  <ContextualHelp(1226)> _
  Public Class BacnetPidLoop
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource

#Region " Update data section "
    ''' <summary>
    ''' This flag is not serialized. Each construction, including deserialization, resets it to
    ''' True.
    ''' </summary>
    <System.NonSerialized()> _
    Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region " Property Accessors "

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        ' The resource's display name is used only when the block is in a document and has a
        ' resource behind Index. Otherwise the generic name of the PID resource type is shown.
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          ' The cast expects the resource behind Index to be a BacnetPidResource, which is the
          ' type the Index property was registered with in CreateProperties.
          Return CType(IndexProperty.Resource(), BacnetPidResource).GetDefaultNameToDisplay()
        Else
          ' When there is no document or no resource, the name comes from the resource type alone,
          ' so every unplaced or unassigned PID block shows the same name.
          Return ResourceManager.GetResourceDisplayName(GetType(BacnetPidResource))
        End If
      End Get
    End Property

    ''' <summary>
    ''' The image is fetched by the fixed key "Pid", not derived from the class name, so renaming
    ''' the class leaves the picture unchanged.
    ''' </summary>
    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return Shape.GetBlockImage("Pid")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        ' Returns a constant, so every instance of this block falls in the General category
        ' whatever its resource.
        Return BlockCategory.General
      End Get
    End Property

    ''' <summary>
    ''' The cast relies on CreateProperties having added the "Index" property.
    ''' </summary>
    Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return CType(Me.Properties("Index"), LimitedResourceProperty)
      End Get
    End Property
    ''' <summary>
    ''' Index keeps no field of its own; both accessors pass straight through to the
    ''' LimitedResourceProperty that IndexProperty returns.
    ''' </summary>
    Public Property Index() As Integer Implements ILimitedResource.Index
      Get
        Return IndexProperty.Value
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property
    ''' <summary>
    ''' The class does not implement IResourceDrivenContent, so a change to the resource behind it
    ''' adjusts neither ports nor formats.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
      Get
        ' This type must stay the same as the one given to the LimitedResourceProperty in
        ' CreateProperties, because ProgrammaticName casts the resolved resource to it.
        Return GetType(BacnetPidResource)
      End Get
    End Property
    ''' <summary>
    ''' It is implemented privately, so it is reachable only through ISelfResourceManageable.
    ''' </summary>
    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        ' Reads and writes only the non-serialized backing field, so a deserialized block reports
        ' True here until something sets it through the interface.
        Return m_ResourceManagementEnabled
      End Get
      Set(ByVal Value As Boolean)
        m_ResourceManagementEnabled = Value
      End Set
    End Property
    ''' <summary>
    ''' Browsable(False) keeps these port accessors out of property browsers. Each one casts
    ''' whatever the InputPorts collection holds under its literal key, so a key that matches no
    ''' name in CreatePorts will not find the intended port.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property InputInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Input"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SetpointInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Setpoint"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property FeedbackInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Feedback"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ProportionalBandInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("ProportionalBand"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property IntegralTimeInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("IntegralTime"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DerivativeTimeInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("DerivativeTime"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DeadbandInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Deadband"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BiasInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Bias"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RampTimeInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("RampTime"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SaturationTimeInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("SaturationTime"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property EnabledInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Enabled"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SaturationTimeHighLimitEnableInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("SaturationTimeHighLimitEnable"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SaturationTimeLowLimitEnableInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("SaturationTimeLowLimitEnable"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ActionInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Action"), InputPort)
      End Get
    End Property
    ''' <summary>
    ''' The output accessors follow the same pattern against OutputPorts, and their keys must match
    ''' the names added in CreatePorts.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SaturationStatusOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("SaturationStatus"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property OutputOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Output"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NumberOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Number"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property OutOfServiceOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("OutOfService"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property FaultOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Fault"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property OverriddenOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Overridden"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ReliabilityOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Reliability"), OutputPort)
      End Get
    End Property


#End Region

#Region " Constructors "
    ''' <summary>
    ''' Status flags get a Boolean format, and Reliability uses the standard reliability
    ''' enumeration. These formats are set only by this constructor; the deserializing one rebuilds
    ''' the ports alone.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      ' The ports must exist before the format assignments below, because those assignments reach
      ' the ports through the key-based accessors.
      CreatePorts()
      ' Sets a fixed width for a newly constructed block; the deserializing constructor does not
      ' set it.
      Width = 156

      OutOfServiceOutput.Format = New BooleanFormat()
      FaultOutput.Format = New BooleanFormat()
      OverriddenOutput.Format = New BooleanFormat()
      ' The Reliability format is looked up by name from the shared enumeration manager rather
      ' than built here, so its values come from whatever that manager holds under
      ' "Bacnet.Standard.Reliability".
      ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
    End Sub

    ''' <summary>
    ''' Ports are not serialized with the block. They are recreated here, after the base has
    ''' restored its state.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      ' The base restores its serialized state first, and only then does CreatePorts rebuild the
      ' ports for this block.
      MyBase.New(info, context)
      ' Because this constructor skips the format assignments of the parameterless constructor,
      ' the status and Reliability outputs of a deserialized block keep whatever format a new
      ' OutputPort starts with.
      CreatePorts()
    End Sub

#End Region

#Region " Content Management "

    ''' <summary>
    ''' Nothing in this class calls CreateProperties, yet IndexProperty, Index and ProgrammaticName
    ''' all depend on the "Index" entry it adds.
    ''' </summary>
    Protected Overrides Sub CreateProperties()
      ' Index is the only property registered here.
      Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetPidResource)))
    End Sub

    ''' <summary>
    ''' The port names must match the keys the accessors look up. Each input receives a distinct
    ''' number from 1 to 14.
    ''' </summary>
    Private Sub CreatePorts()
      ' The numbers follow the order of the Add calls, not the order of the accessors; for
      ' example, Action gets 11 and Enabled gets 14.
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 1))
      InputPorts.Add(New InputPort(Me, "Setpoint", PortType.Numeric, False, 2))
      InputPorts.Add(New InputPort(Me, "Feedback", PortType.Numeric, False, 3))
      InputPorts.Add(New InputPort(Me, "ProportionalBand", PortType.Numeric, False, 4))
      InputPorts.Add(New InputPort(Me, "IntegralTime", PortType.Numeric, False, 5))
      InputPorts.Add(New InputPort(Me, "DerivativeTime", PortType.Numeric, False, 6))
      InputPorts.Add(New InputPort(Me, "Deadband", PortType.Numeric, False, 7))
      InputPorts.Add(New InputPort(Me, "Bias", PortType.Numeric, False, 8))
      InputPorts.Add(New InputPort(Me, "RampTime", PortType.Numeric, False, 9))
      InputPorts.Add(New InputPort(Me, "SaturationTime", PortType.Numeric, False, 10))
      InputPorts.Add(New InputPort(Me, "Action", PortType.Numeric, False, 11))
      InputPorts.Add(New InputPort(Me, "SaturationTimeHighLimitEnable", PortType.Numeric, False, 12))
      InputPorts.Add(New InputPort(Me, "SaturationTimeLowLimitEnable", PortType.Numeric, False, 13))
      InputPorts.Add(New InputPort(Me, "Enabled", PortType.Numeric, False, 14))
      ' Outputs are built without a number argument, and each one is numeric even where its format
      ' later shows it as a Boolean or an enumeration.
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SaturationStatus", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Overridden", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
      ' By default only Input, Setpoint, Feedback and Enabled are visible among the inputs, and
      ' only Output among the outputs.
      OutputOutput.SetIsPrimary(True)
      ' Visibility can only be set after every port has been added, because each accessor looks
      ' its port up by key. Any port not hidden here stays visible by default.
      RampTimeInput.Visible = False
      BiasInput.Visible = False
      SaturationTimeInput.Visible = False
      DeadbandInput.Visible = False
      SaturationTimeInput.Visible = False
      ActionInput.Visible = False
      SaturationTimeHighLimitEnableInput.Visible = False
      SaturationTimeLowLimitEnableInput.Visible = False
      ProportionalBandInput.Visible = False
      IntegralTimeInput.Visible = False
      DerivativeTimeInput.Visible = False
      ' All outputs other than Output are hidden, so the status and Reliability outputs appear
      ' only when they are made visible again.
      SaturationStatusOutput.Visible = False
      NumberOutput.Visible = False
      OutOfServiceOutput.Visible = False
      FaultOutput.Visible = False
      OverriddenOutput.Visible = False
      ReliabilityOutput.Visible = False

    End Sub

    ''' <summary>
    ''' The parameterless constructor supplies a full port set and formats before the properties are
    ''' copied across.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      ' The parameterless constructor gives the copy its own ports, width and output formats, so
      ' none of these are shared with the source block.
      Dim cloned As New BacnetPidLoop

      ' Copies the source's shape properties onto the new instance after its ports exist, so any
      ' copied state that refers to ports has ports to land on.
      CopyShapeProperties(cloned)

      ' Returns the copy typed as Shape to match the base signature, so callers must cast it to
      ' reach the block's typed port accessors.
      Return cloned
    End Function

#End Region

  End Class

End Namespace
