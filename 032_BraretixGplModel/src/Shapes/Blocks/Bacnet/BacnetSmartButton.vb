' Defines the diagram block for one BACnet smart button device, bound through its Index property
' to a BacnetSmartButtonResource. CreatePorts builds one LED input and a fixed set of outputs: the
' space temperature, a setpoint, occupancy, the fan speed and four digital inputs, each sensed
' value with its own out-of-service, fault and reliability outputs, plus a hidden Number output.
' The constructor gives the boolean and reliability outputs their formats. UpdateContent picks
' Fahrenheit or Celsius for the space temperature from the project's measurement system.
' GetOutputNumberFromPort maps any output port to the number of its device point.
#Region "Imports"

Imports System.ComponentModel

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.ContextualHelp

#End Region ' Imports

Namespace Shapes.Blocks.Bacnet

  <Serializable(), SinglePlatformRequirement("Bacnet"), SinglePlatformRequirement("Template:SmartButton"), ContextualHelp(ContextualHelpIDs.BacnetSmartButton)>
  Public Class BacnetSmartButton
    Inherits Block
    Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent, IDynamicIOBlock

#Region "ISelfResourceManageable"

    ''' <summary>
    ''' The initializer runs in both constructors, so a deserialized block also starts with True
    ''' even though the field is not serialized.
    ''' </summary>
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

#End Region ' ISelfResourceManageable

#Region "Constructors/Initializers"

    ''' <summary>
    ''' Ports must exist before the formats below are set, because every shortcut finds its port by
    ''' name.
    ''' </summary>
    Public Sub New()
      CreatePorts()

      Me.Width = 132

      ' Setpoint, FanSpeed and SpaceTemp get no format here; SpaceTemp gets one in UpdateContent
      ' once a resource is bound.
      Me.OccupancyOutput.Format = New BooleanFormat()

      ' Every reliability output gets the same standard Reliability enumeration format, and each
      ' out-of-service and fault output is shown as a boolean.
      Me.SpaceTempReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
      Me.SpaceTempOutOfServiceOutput.Format = New BooleanFormat()
      Me.SpaceTempFaultOutput.Format = New BooleanFormat()

      Me.DigitalInput1Output.Format = New BooleanFormat()
      Me.DigitalInput1ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
      Me.DigitalInput1OutOfServiceOutput.Format = New BooleanFormat()
      Me.DigitalInput1FaultOutput.Format = New BooleanFormat()

      Me.DigitalInput2Output.Format = New BooleanFormat()
      Me.DigitalInput2ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
      Me.DigitalInput2OutOfServiceOutput.Format = New BooleanFormat()
      Me.DigitalInput2FaultOutput.Format = New BooleanFormat()

      Me.DigitalInput3Output.Format = New BooleanFormat()
      Me.DigitalInput3ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
      Me.DigitalInput3OutOfServiceOutput.Format = New BooleanFormat()
      Me.DigitalInput3FaultOutput.Format = New BooleanFormat()

      Me.DigitalInput4Output.Format = New BooleanFormat()
      Me.DigitalInput4ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
      Me.DigitalInput4OutOfServiceOutput.Format = New BooleanFormat()
      Me.DigitalInput4FaultOutput.Format = New BooleanFormat()
    End Sub

    ' Deserialization constructor
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      ' The base constructor restores the serialized state, and the ports are then added again;
      ' the formats from the parameterless constructor are not repeated here.
      MyBase.New(info, context)

      CreatePorts()
    End Sub

    Protected Overrides Sub CreateProperties()
      ' Unlike the light output, the index property keeps its default flags here.
      Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetSmartButtonResource)))
    End Sub

    Private Sub CreatePorts()
      ' LED is the only input, and it has no shortcut property below.
      InputPorts.Add(New InputPort(Me, "LED", PortType.Numeric))

      ' Each sensed value is followed by its OutOfService, Fault and Reliability ports.
      ' GetOutputNumberFromPort relies on these names sharing a prefix with their value port.
      OutputPorts.Add(New OutputPort(Me, "SpaceTemp", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SpaceTempOutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SpaceTempFault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SpaceTempReliability", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "Setpoint", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "Occupancy", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "FanSpeed", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "DigitalInput1", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput1OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput1Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput1Reliability", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "DigitalInput2", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput2OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput2Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput2Reliability", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "DigitalInput3", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput3OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput3Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput3Reliability", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "DigitalInput4", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput4OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput4Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DigitalInput4Reliability", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))

      ' SpaceTemp is the only primary port. Every status port and Number are hidden but still
      ' exist and can be found by name.
      Me.SpaceTempOutput.SetIsPrimary(True)

      Me.NumberOutput.Visible = False
      Me.SpaceTempOutOfServiceOutput.Visible = False
      Me.SpaceTempFaultOutput.Visible = False
      Me.SpaceTempReliabilityOutput.Visible = False
      Me.DigitalInput1OutOfServiceOutput.Visible = False
      Me.DigitalInput1FaultOutput.Visible = False
      Me.DigitalInput1ReliabilityOutput.Visible = False
      Me.DigitalInput2OutOfServiceOutput.Visible = False
      Me.DigitalInput2FaultOutput.Visible = False
      Me.DigitalInput2ReliabilityOutput.Visible = False
      Me.DigitalInput3OutOfServiceOutput.Visible = False
      Me.DigitalInput3FaultOutput.Visible = False
      Me.DigitalInput3ReliabilityOutput.Visible = False
      Me.DigitalInput4OutOfServiceOutput.Visible = False
      Me.DigitalInput4FaultOutput.Visible = False
      Me.DigitalInput4ReliabilityOutput.Visible = False
    End Sub

#End Region ' Constructors/Initializers

#Region "ProgrammaticName"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' Always the generic display name of the resource type, whether or not the block is bound.
        Return ResourceManager.GetResourceDisplayName(GetType(BacnetSmartButtonResource))
      End Get
    End Property

#End Region ' ProgrammaticName

#Region "Image"

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      ' Both overrides only defer to Block, so this block uses the base image and category.
      Return MyBase.InternalGetImage()
    End Function

#End Region ' Image

#Region "Category"

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return MyBase.Category
      End Get
    End Property

#End Region ' Category

#Region "Index Property"

    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return CType(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

#End Region ' Index Property

#Region "Index"

    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        ' CInt turns a Nothing value into 0, so an unset index reads as 0.
        Return CInt(IndexProperty.Value)
      End Get
      Set(Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

#End Region ' Index

#Region "ISelfResourceManageable Implementation"

    <Browsable(False)>
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(BacnetSmartButtonResource)
      End Get
    End Property

    ''' <summary>
    ''' Private, so only callers using the ISelfResourceManageable interface can read or set it.
    ''' </summary>
    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

#End Region

#Region "Port Shortcuts"

    ''' <summary>
    ''' The lookup uses the name Occupancy in InputPorts.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property OccupancyInput As InputPort
      Get
        Return CType(InputPorts("Occupancy"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OccupancyOutput As OutputPort
      Get
        Return CType(OutputPorts("Occupancy"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SpaceTempOutput As OutputPort
      Get
        Return CType(OutputPorts("SpaceTemp"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SpaceTempOutOfServiceOutput As OutputPort
      Get
        Return CType(OutputPorts("SpaceTempOutOfService"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SpaceTempFaultOutput As OutputPort
      Get
        Return CType(OutputPorts("SpaceTempFault"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SpaceTempReliabilityOutput As OutputPort
      Get
        Return CType(OutputPorts("SpaceTempReliability"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SetpointOutput As OutputPort
      Get
        Return CType(OutputPorts("Setpoint"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FanSpeedOutput As OutputPort
      Get
        Return CType(OutputPorts("FanSpeed"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput1Output As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput1"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput1OutOfServiceOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput1OutOfService"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput1FaultOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput1Fault"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput1ReliabilityOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput1Reliability"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput2Output As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput2"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput2OutOfServiceOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput2OutOfService"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput2FaultOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput2Fault"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput2ReliabilityOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput2Reliability"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput3Output As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput3"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput3OutOfServiceOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput3OutOfService"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput3FaultOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput3Fault"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput3ReliabilityOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput3Reliability"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput4Output As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput4"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput4OutOfServiceOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput4OutOfService"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput4FaultOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput4Fault"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DigitalInput4ReliabilityOutput As OutputPort
      Get
        Return CType(OutputPorts("DigitalInput4Reliability"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput As OutputPort
      Get
        Return CType(OutputPorts("Number"), OutputPort)
      End Get
    End Property

#End Region ' Port Shortcuts

#Region "Dynamic Port Creation"

    <Browsable(False)>
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        ' Always False, so the outputs stay the fixed set built in CreatePorts.
        Return False
      End Get
    End Property

#End Region ' Dynamic Port Creation

#Region "Clone"

    ''' <summary>
    ''' The new instance gets its ports and formats from the parameterless constructor before
    ''' CopyShapeProperties copies the properties across.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      Dim s As New BacnetSmartButton

      CopyShapeProperties(s)

      Return s
    End Function

#End Region ' Clone

#Region "IResourceDrivenContent"

    Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
    End Sub

#End Region ' IResourceDrivenContent

#Region "IResourceDrivenContent Implementation"

    Public Sub UpdateContent(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      ' A null resource leaves the SpaceTemp format as it was. MeasurementSystem.US selects
      ' Fahrenheit, and any other system selects Celsius.
      If resource IsNot Nothing Then
        If resource.Project.MeasurementSystem = Network.Data.MeasurementSystem.US Then
          Me.SpaceTempOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.DegreesFahrenheit))
        Else
          Me.SpaceTempOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.DegreesCelsius))
        End If
      End If
    End Sub

#End Region ' IResourceDrivenContent Implementation

#Region "Output Numbers"

    ''' <summary>
    ''' Prefix tests catch a value port together with its status ports, and the case is ignored. For
    ''' example, DigitalInput3Fault starts with DigitalInput3 and gets 6, and SpaceTempReliability
    ''' gets 0. Setpoint, Occupancy and FanSpeed are matched by reference.
    ''' </summary>
    Public Function GetOutputNumberFromPort(port As IPort) As Integer
      If port.Name.StartsWith("SpaceTemp", StringComparison.InvariantCultureIgnoreCase) Then
        Return 0
      ElseIf port Is Me.SetpointOutput Then
        Return 1
      ElseIf port Is Me.OccupancyOutput Then
        Return 2
      ElseIf port Is Me.FanSpeedOutput Then
        Return 3
      ElseIf port.Name.StartsWith("DigitalInput1", StringComparison.InvariantCultureIgnoreCase) Then
        Return 4
      ElseIf port.Name.StartsWith("DigitalInput2", StringComparison.InvariantCultureIgnoreCase) Then
        Return 5
      ElseIf port.Name.StartsWith("DigitalInput3", StringComparison.InvariantCultureIgnoreCase) Then
        Return 6
      ElseIf port.Name.StartsWith("DigitalInput4", StringComparison.InvariantCultureIgnoreCase) Then
        Return 7
      Else
        ' Number, LED and any port not named above also get 0, the same number as the SpaceTemp
        ' ports, so callers cannot tell them apart by this result.
        Return 0
      End If
    End Function

#End Region ' Output Numbers

  End Class ' BacnetSmartButton

End Namespace ' Braretix.Gpl.Model.Shapes.Blocks.Bacnet
