' Models a canvas block tied to one ShortStackSmartButtonResource slot. It has a single numeric
' "LED" input and a fixed set of numeric outputs for space temperature, setpoint, occupancy, fan
' speed, four digital inputs and a hidden "Number" output. The slot is chosen through the "Index"
' property built in CreateProperties. Every port accessor finds its port by the exact name string
' given in CreatePorts, so both constructors call CreatePorts before any accessor is used. The
' public constructor then attaches display formats to the flag and reliability outputs,
' UpdateContent sets the space temperature unit from the project's measurement system, and
' GetOutputNumberFromPort maps outputs to group numbers 0 to 7.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Shapes.Blocks.ShortStack
    <Serializable(),
    SinglePlatformRequirement("ShortStack"),
    SinglePlatformRequirement("Template:SmartButton"),
    ContextualHelp(0)>
    Public Class ShortStackSmartButton
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource
        Implements IResourceDrivenContent

#Region "Public Overrides"
        ''' <summary>
        ''' The display name comes from the resource manager's name for the resource type, not from
        ''' Index, so every instance of this block reports the same name.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return ResourceManager.GetResourceDisplayName(GetType(ShortStackSmartButtonResource))
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the image (bitmap) to display when this Block is displayed on the Canvas.
        ''' </summary>
        ''' <returns>An instance implementing Image if an image was retrieved; 'Nothing' (null) otherwise.
        ''' </returns>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return MyBase.InternalGetImage()
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return MyBase.Category
            End Get
        End Property

#End Region ' Public Overrides

#Region "Public Properties"
        ''' <summary>
        ''' The "Index" key must match the name given to the LimitedResourceProperty in
        ''' CreateProperties, since the property is found only by that string and then cast to
        ''' LimitedResourceProperty.
        ''' </summary>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return DirectCast(MyBase.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' The slot number is held in the LimitedResourceProperty as an Object; the getter converts
        ''' it with CInt, so a stored value that cannot convert to Integer throws on read.
        ''' </summary>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Must name the same type that CreateProperties passes to the LimitedResourceProperty, so
        ''' that ResourceType and the Index property both refer to ShortStackSmartButtonResource.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(ShortStackSmartButtonResource)
            End Get
        End Property

        ''' <summary>
        ''' NonSerialized keeps this flag out of the saved block; the initializer runs in each
        ''' constructor that calls MyBase.New, deserialization included, so the flag starts as True
        ''' after loading.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True
        ''' <summary>
        ''' Declared Private, so outside code reaches it only through the ISelfResourceManageable
        ''' interface.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property


        ''' <summary>
        ''' This accessor and all the port accessors below look up ports by name, so each string
        ''' must match the one used in CreatePorts exactly; a mismatch shows up only when the
        ''' accessor is first called.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property LedOccupancyInput() As InputPort
            Get
                Return InputPorts.Item("LED")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OccupancyOutput() As OutputPort
            Get
                Return OutputPorts.Item("Occupancy")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SpaceTempOutput() As OutputPort
            Get
                Return OutputPorts.Item("SpaceTemp")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property SetpointOutput() As OutputPort
            Get
                Return OutputPorts.Item("Setpoint")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property FanSpeedOutput() As OutputPort
            Get
                Return OutputPorts.Item("FanSpeed")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput1Output() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput1")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput1OutOfServiceOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput1OutOfService")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput1FaultOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput1Fault")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput1ReliabilityOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput1Reliability")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput2Output() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput2")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput2OutOfServiceOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput2OutOfService")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput2FaultOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput2Fault")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput2ReliabilityOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput2Reliability")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput3Output() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput3")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput3OutOfServiceOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput3OutOfService")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput3FaultOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput3Fault")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput3ReliabilityOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput3Reliability")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput4Output() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput4")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput4OutOfServiceOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput4OutOfService")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput4FaultOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput4Fault")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property DigitalInput4ReliabilityOutput() As OutputPort
            Get
                Return OutputPorts.Item("DigitalInput4Reliability")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return OutputPorts.Item("Number")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SpaceTempOutOfServiceOutput() As OutputPort
            Get
                Return OutputPorts.Item("SpaceTempOutOfService")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property SpaceTempFaultOutput() As OutputPort
            Get
                Return OutputPorts.Item("SpaceTempFault")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property SpaceTempReliabilityOutput() As OutputPort
            Get
                Return OutputPorts.Item("SpaceTempReliability")
            End Get
        End Property

        ''' <summary>
        ''' The getter is a constant False; this block's ports are the fixed set added in
        ''' CreatePorts.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property
#End Region ' Public Properties

#Region "Constructors"

        ''' <summary>
        ''' CreatePorts runs first because every Format assignment below goes through a name-based
        ''' port accessor that needs the port to exist already.
        ''' </summary>
        Public Sub New()
            CreatePorts()

            Width = 132

            ' Flag outputs stay PortType.Numeric and are given a BooleanFormat here. SpaceTemp
            ' gets its format later from UpdateContent, and Setpoint, FanSpeed and Number get no
            ' format in this constructor.
            OccupancyOutput.Format = New BooleanFormat
            ' Each reliability output gets the enumeration format that GeneralEnumerationManager
            ' returns for the name "ShortStack.Standard.Reliability"; the same lookup is repeated
            ' for the four digital-input reliability outputs.
            SpaceTempReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
            SpaceTempOutOfServiceOutput.Format = New BooleanFormat
            SpaceTempFaultOutput.Format = New BooleanFormat
            DigitalInput1Output.Format = New BooleanFormat
            DigitalInput1ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
            DigitalInput1OutOfServiceOutput.Format = New BooleanFormat
            DigitalInput1FaultOutput.Format = New BooleanFormat
            DigitalInput2Output.Format = New BooleanFormat
            DigitalInput2ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
            DigitalInput2OutOfServiceOutput.Format = New BooleanFormat
            DigitalInput2FaultOutput.Format = New BooleanFormat
            DigitalInput3Output.Format = New BooleanFormat
            DigitalInput3ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
            DigitalInput3OutOfServiceOutput.Format = New BooleanFormat
            DigitalInput3FaultOutput.Format = New BooleanFormat
            DigitalInput4Output.Format = New BooleanFormat
            DigitalInput4ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
            DigitalInput4OutOfServiceOutput.Format = New BooleanFormat
            DigitalInput4FaultOutput.Format = New BooleanFormat
        End Sub

        ''' <summary>
        ''' On the deserialization path the ports are re-added after the base constructor has read
        ''' its data; Width and the port formats from the public constructor are not assigned here.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region ' Constructors

#Region "Protected Methods"

        ''' <summary>
        ''' Adds the only property this block defines. Its name "Index" and its resource type must
        ''' agree with IndexProperty and ResourceType.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackSmartButtonResource)))
        End Sub

        ''' <summary>
        ''' Adds one numeric input and 24 numeric outputs, all with this block as owner; the name
        ''' strings here are the keys that every port accessor uses.
        ''' </summary>
        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "LED", PortType.Numeric))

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
            ' Marking SpaceTemp primary and setting visibility must come after all Add calls,
            ' because these accessors look the ports up by name.
            SpaceTempOutput.SetIsPrimary(True)
            ' Number and the OutOfService, Fault and Reliability companions of SpaceTemp and of
            ' each digital input are set hidden; the other outputs are not touched here.
            NumberOutput.Visible = False

            SpaceTempOutOfServiceOutput.Visible = False
            SpaceTempFaultOutput.Visible = False
            SpaceTempReliabilityOutput.Visible = False

            DigitalInput1OutOfServiceOutput.Visible = False
            DigitalInput1FaultOutput.Visible = False
            DigitalInput1ReliabilityOutput.Visible = False

            DigitalInput2OutOfServiceOutput.Visible = False
            DigitalInput2FaultOutput.Visible = False
            DigitalInput2ReliabilityOutput.Visible = False

            DigitalInput3OutOfServiceOutput.Visible = False
            DigitalInput3FaultOutput.Visible = False
            DigitalInput3ReliabilityOutput.Visible = False

            DigitalInput4OutOfServiceOutput.Visible = False
            DigitalInput4FaultOutput.Visible = False
            DigitalInput4ReliabilityOutput.Visible = False
        End Sub

        ''' <summary>
        ''' The new block is built through the public constructor, so its ports, width and formats
        ''' come from there; CopyShapeProperties then carries over this instance's shape properties.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim block = New ShortStackSmartButton
            CopyShapeProperties(block)
            Return block
        End Function

        Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
        End Sub

        ''' <summary>
        ''' A Nothing resource returns at once and leaves the current SpaceTemp format as it was.
        ''' </summary>
        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            If resource Is Nothing Then
                Return
            End If

            ' Metric selects Celsius, and any other measurement system falls to the Else branch
            ' and selects Fahrenheit; only SpaceTempOutput is given a unit here.
            If resource.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
                SpaceTempOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.GPL_SI_Temperature_Celsius))
            Else
                SpaceTempOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.GPL_Imperial_Temperature_Fahrenheit))
            End If
        End Sub


        ''' <summary>
        ''' Groups ports into numbers: the SpaceTemp group is 0, Setpoint 1, Occupancy 2, FanSpeed
        ''' 3, and DigitalInputN together with its companions 3+N. SpaceTemp and digital inputs
        ''' match by case-insensitive name prefix, so companions share their parent's number; for
        ''' example, "DigitalInput2Reliability" starts with "DigitalInput2" and returns 5.
        ''' </summary>
        Function GetOutputNumberFromPort(port As IPort) As Integer
            If port.Name.StartsWith("SpaceTemp", StringComparison.InvariantCultureIgnoreCase) Then
                Return 0
            End If
            ' Setpoint, Occupancy and FanSpeed are matched by object identity with this block's
            ' own ports, so a same-named port from another block does not match and falls through
            ' to 0.
            If port Is SetpointOutput Then
                Return 1
            End If
            If port Is OccupancyOutput Then
                Return 2
            End If
            If port Is FanSpeedOutput Then
                Return 3
            End If
            If port.Name.StartsWith("DigitalInput1", StringComparison.InvariantCultureIgnoreCase) Then
                Return 4
            End If
            If port.Name.StartsWith("DigitalInput2", StringComparison.InvariantCultureIgnoreCase) Then
                Return 5
            End If
            If port.Name.StartsWith("DigitalInput3", StringComparison.InvariantCultureIgnoreCase) Then
                Return 6
            End If
            If port.Name.StartsWith("DigitalInput4", StringComparison.InvariantCultureIgnoreCase) Then
                Return 7
            End If
            ' Anything unmatched, including the "Number" output and the "LED" input, returns 0,
            ' the same number as the SpaceTemp group.
            Return 0
        End Function

#End Region ' Protected Methods
    End Class
End Namespace
