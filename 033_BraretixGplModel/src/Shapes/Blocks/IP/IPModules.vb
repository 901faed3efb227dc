' Defines diagram blocks for the IP platform: an abstract generic BACnet IP value block, two
' generic SmartVue memory-element blocks (a Boolean condition and a value register), and a BACnet
' IP floating output block bound to a limited resource. Each block builds its ports by name in a
' CreatePorts routine that both its normal and its deserialization constructor call. The port
' accessor properties look those ports up by the same names, so the names in the two places must
' stay in step. The floating output also copies the formats of its Close and Open state ports onto
' the hardware output resources that its floating resource points to, both when its resource
' content is refreshed and when one of those port formats changes.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes

Namespace Shapes.Blocks.IP
#Region "Generic"

    ''' <summary>
    ''' Generic object used to replace when removing the module IO Blocks or other events
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    <SinglePlatformRequirement("IP.Bacnet")> _
    Public MustInherit Class GenericBacnetIPValueObject
        Inherits Shapes.Blocks.Block
        Implements IGenericBlock

#Region "Properties"
        ''' <summary>
        ''' Each concrete subclass supplies the type that the IGenericBlock contract reports for
        ''' this generic block.
        ''' </summary>
        Public MustOverride Function GetPrimeBlockType() As System.Type Implements IGenericBlock.GetPrimeBlockType

        ''' <summary>
        ''' Places every subclass in the Generics category of the block palette.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As Shapes.Blocks.BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property NumberInput() As Shapes.Blocks.InputPort
            Get
                ' Each accessor here looks its port up by the exact name used in CreatePorts, so
                ' renaming a port there without changing the key here breaks the lookup.
                Return Me.InputPorts("Number")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InputInput() As Shapes.Blocks.InputPort
            Get
                Return Me.InputPorts("Input")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PriorityInput() As Shapes.Blocks.InputPort
            Get
                Return Me.InputPorts("Priority")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property TriggerBroadcastInput() As InputPort
            Get
                Return Me.InputPorts("TriggerBroadcast")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property TriggerTrendLogInput() As InputPort
            Get
                Return Me.InputPorts("TriggerTrendLog")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property AlarmInhibitInput() As InputPort
            Get
                Return Me.InputPorts("AlarmInhibit")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutputOutput() As Shapes.Blocks.OutputPort
            Get
                Return Me.OutputPorts("Output")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutOfServiceOutput() As OutputPort
            Get
                Return Me.OutputPorts("OutOfService")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property FaultOutput() As OutputPort
            Get
                Return Me.OutputPorts("Fault")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property UpdateOutput() As OutputPort
            Get
                Return Me.OutputPorts("Update")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PriorityOutput() As OutputPort
            Get
                Return Me.OutputPorts("Priority")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InAlarmOutput() As OutputPort
            Get
                Return Me.OutputPorts("InAlarm")
            End Get
        End Property

#End Region

#Region "Constructors"
        ''' <summary>
        ''' CreatePorts has to run before the format assignments below, because those assignments
        ''' reach the ports through the name-based accessors.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.Width = 132

            Me.CreatePorts()
            Me.OutOfServiceOutput.Format = New Shapes.Blocks.BooleanFormat()
            Me.FaultOutput.Format = New Shapes.Blocks.BooleanFormat()

            ' The Priority output uses the shared enumeration format registered under this key,
            ' while the other status outputs are shown as Booleans.
            Me.PriorityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
            Me.UpdateOutput.Format = New Shapes.Blocks.BooleanFormat()
            Me.InAlarmOutput.Format = New Shapes.Blocks.BooleanFormat()
        End Sub

        ''' <summary>
        '''     Constructor for deserialization.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Rebuilds the named ports through CreatePorts once the base class has been restored
            ' from the serialization info.
            MyBase.New(info, context)
            CreatePorts()
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Overridable and called from both constructors, so an override runs during base
        ''' construction, before the derived class's own constructor body. An override that skips
        ''' MyBase.CreatePorts leaves the accessors above with no ports to find.
        ''' </summary>
        Protected Overridable Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Number", Shapes.Blocks.PortType.Signal, True))
            Me.InputPorts.Add(New InputPort(Me, "Input", Shapes.Blocks.PortType.Signal, False, 3))
            Me.InputPorts.Add(New InputPort(Me, "Priority", Shapes.Blocks.PortType.Signal))
            Me.InputPorts.Add(New InputPort(Me, "TriggerBroadcast", Shapes.Blocks.PortType.Signal))
            Me.InputPorts.Add(New InputPort(Me, "TriggerTrendLog", Shapes.Blocks.PortType.Signal))
            Me.InputPorts.Add(New InputPort(Me, "AlarmInhibit", Shapes.Blocks.PortType.Signal, False, 10))

            Me.OutputPorts.Add(New OutputPort(Me, "Output", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "OutOfService", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "Fault", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "Priority", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "Update", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "InAlarm", Shapes.Blocks.PortType.Signal))

            ' The dependency settings live on InputPortConfiguration, hence the casts. Number and
            ' Priority are dependency-only, and Number alone gets an offset value of -1.
            DirectCast(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            DirectCast(Me.PriorityInput.Configuration, InputPortConfiguration).DependencyOnly = True

            DirectCast(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1

            ' Together with the loop below, these lines make Number a dependency of every port
            ' except itself and Priority. Input also depends on Priority.
            Me.InputInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.InputInput.Configuration.InputDependencies.Add(Me.PriorityInput)
            Me.TriggerBroadcastInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.TriggerTrendLogInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.AlarmInhibitInput.Configuration.InputDependencies.Add(Me.NumberInput)

            ' Priority defaults to 16, and the Input port is registered as the conditional link
            ' for that default value.
            Me.PriorityInput.DefaultValue = New DefaultValueInfo(16)
            Me.PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.InputInput)

            ' Runs only after all six outputs have been added, so each of them gets the Number
            ' dependency. An output added after this loop would not get it.
            For Each outputPort As OutputPort In Me.OutputPorts
                outputPort.Configuration.InputDependencies.Add(Me.NumberInput)
            Next

            ' Output is marked as the block's primary output.
            Me.OutputOutput.SetIsPrimary(True)

            ' After these lines, only Number, Input and Output remain visible. Every other port
            ' exists but is hidden.
            Me.PriorityInput.Visible = False
            Me.OutOfServiceOutput.Visible = False
            Me.FaultOutput.Visible = False

            Me.PriorityOutput.Visible = False
            Me.UpdateOutput.Visible = False
            Me.InAlarmOutput.Visible = False
            Me.TriggerBroadcastInput.Visible = False
            Me.TriggerTrendLogInput.Visible = False
            Me.AlarmInhibitInput.Visible = False
        End Sub

#End Region

    End Class
#End Region

#Region "Specifics"

#Region "Condition"

    ''' <summary>
    ''' Generic memory-element block with one Boolean input and one Boolean output, tied to the IP
    ''' platform and the SmartVue module template. It reports IPSmartVueModule as its prime block
    ''' type.
    ''' </summary>
    <Serializable()> _
    <SinglePlatformRequirement("IP")> _
    <SinglePlatformRequirement("Template:SmartVueModule")> _
    <ContextualHelp(909)> _
    Public Class GenericIPSmartVueCondition
        Inherits GenericMemoryElementBlock


        ''' <summary>
        ''' Fixed name that does not depend on any resource. The register block below uses a
        ''' different fixed name.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Generic ComSensor Condition"
            End Get
        End Property

        ''' <summary>
        ''' Uses the same block image as the register block.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("SmartSensorInput")
        End Function

#Region "Ports"

        ''' <summary>
        ''' The DirectCast relies on the base helpers used in CreatePorts creating exported port
        ''' types under these names.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InputInput() As ExportedInputPort
            Get
                Return DirectCast(InputPorts("Input"), ExportedInputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutputOutput() As ExportedOutputPort
            Get
                Return DirectCast(OutputPorts("Output"), ExportedOutputPort)
            End Get
        End Property

#End Region

#Region "Properties"

        ''' <summary>
        ''' These overrides are read by GenericMemoryElementBlock: this block works without a
        ''' priority but with a module.
        ''' </summary>
        Protected Overrides ReadOnly Property UsePriority() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property UseModule() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' With no explicit MyBase.New, the base parameterless constructor runs first. Ports are
        ''' then created before the width is set.
        ''' </summary>
        Public Sub New()

            Me.CreatePorts()
            Me.Width = 180
        End Sub

        ''' <summary>
        ''' Constructor for deserialization.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Ports are rebuilt after the base has been restored, the same way the parameterless
            ' constructor builds them.
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub

#End Region

#Region "Methods"

        Private Sub CreatePorts()
            ' Both ports carry Boolean data. The input is created with False as its third
            ' argument.
            MyBase.CreateMemoryElementInput("Input", Shapes.PortDataTypes.Boolean, False)
            MyBase.CreateMemoryElementOutput("Output", Shapes.PortDataTypes.Boolean)
        End Sub

        ''' <summary>
        ''' The new instance already has its own ports from its constructor before
        ''' CopyShapeProperties copies this block's shape properties onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shapes.Shape
            Dim newBlock As New GenericIPSmartVueCondition()
            Me.CopyShapeProperties(newBlock)
            Return newBlock
        End Function

        ''' <summary>
        ''' Links this generic block to IPSmartVueModule through the IGenericBlock-style prime type
        ''' lookup.
        ''' </summary>
        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IPSmartVueModule)
        End Function

#End Region

    End Class

#End Region

#Region "Register"

    ''' <summary>
    ''' Generic memory-element block for a numeric value: Value input and output, plus a Digital
    ''' Update output displayed with a Boolean format.
    ''' </summary>
    <Serializable()> _
    <SinglePlatformRequirement("IP")> _
    <SinglePlatformRequirement("Template:SmartVueModule")> _
    <ContextualHelp(974)> _
    Public Class GenericIPSmartVueRegister
        Inherits GenericMemoryElementBlock


        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Fixed name, distinct from the condition block's name, that does not depend on
                ' any resource.
                Return "Generic ComSensor Value"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("SmartSensorInput")
        End Function

#Region "Ports"

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InputInput() As ExportedInputPort
            Get
                Return DirectCast(InputPorts("Input"), ExportedInputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutputOutput() As ExportedOutputPort
            Get
                Return DirectCast(OutputPorts("Output"), ExportedOutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Update is added only by this block's CreatePorts. The condition block has no such port.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property UpdateOutput() As ExportedOutputPort
            Get
                Return DirectCast(OutputPorts("Update"), ExportedOutputPort)
            End Get
        End Property

#End Region

#Region "Properties"

        ''' <summary>
        ''' Like the condition block, this block works without a priority but with a module.
        ''' </summary>
        Protected Overrides ReadOnly Property UsePriority() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property UseModule() As Boolean
            Get
                Return True
            End Get
        End Property


#End Region

#Region "Constructors"

        ''' <summary>
        ''' The Update format is assigned after CreatePorts so that the accessor can find the port.
        ''' The width of 156 is narrower than the condition block's 180.
        ''' </summary>
        Public Sub New()

            Me.CreatePorts()
            Me.Width = 156
            Me.UpdateOutput.Format = New Shapes.Blocks.BooleanFormat
        End Sub

        ''' <summary>
        ''' Constructor for deserialization.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The serialization constructor rebuilds the three ports but sets neither the width
            ' nor the Update format.
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub

#End Region

#Region "Methods"

        Private Sub CreatePorts()
            ' Input and Output carry Value data, while Update carries Digital data.
            MyBase.CreateMemoryElementInput("Input", Shapes.PortDataTypes.Value, False)
            MyBase.CreateMemoryElementOutput("Output", Shapes.PortDataTypes.Value)
            MyBase.CreateMemoryElementOutput("Update", Shapes.PortDataTypes.Digital)
        End Sub

        ''' <summary>
        ''' The clone builds fresh ports in its constructor and then receives this block's shape
        ''' properties.
        ''' </summary>
        Public Overrides Function Clone() As Shapes.Shape
            Dim newBlock As New GenericIPSmartVueRegister()
            Me.CopyShapeProperties(newBlock)
            Return newBlock
        End Function

        ''' <summary>
        ''' Shares IPSmartVueModule as its prime block type with the condition block.
        ''' </summary>
        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IPSmartVueModule)
        End Function

#End Region

    End Class

#End Region

#Region "Bacnet IP Floating Output"

    ''' <summary>
    ''' Output block bound through its Index property to a BacnetIPFloatingOutputResource. That
    ''' resource in turn points at one close and one open hardware output resource.
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(1022)> _
    <SinglePlatformRequirement("IP.Bacnet")> _
    <SinglePlatformRequirement("Template:BacnetHardwareOutputFloating")> _
    Public Class BacnetIPFloatingOutput
        Inherits Shapes.Blocks.Block
        Implements Shapes.Blocks.ISelfResourceManageable
        Implements Shapes.Blocks.ILimitedResource
        Implements Shapes.Blocks.IResourceDrivenContent

        ''' <summary>
        ''' Default programmatic name (without using resource name).
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Starts empty and is replaced in both branches below.
                Dim name As String = String.Empty

                ' When the block sits in a document and Index has a resource, the name comes from
                ' that resource. Otherwise, for example for a palette block or an unassigned one,
                ' the display name of the resource type is used.
                If Not Me.Document Is Nothing AndAlso Not Me.IndexProperty.Resource Is Nothing Then
                    name = DirectCast(IndexProperty.Resource, Braretix.Gpl.Model.Configuration.IP.BacnetIPFloatingOutputResource).GetDefaultNameToDisplay()

                Else
                    name = Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(GetType(Braretix.Gpl.Model.Configuration.IP.BacnetIPFloatingOutputResource))
                End If

                Return name
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shapes.Shape.GetBlockImage("FloatingOutput")
        End Function

        Public Overrides ReadOnly Property Category() As Shapes.Blocks.BlockCategory
            Get
                Return BlockCategory.Output
            End Get
        End Property

#Region "Resource"

        ''' <summary>
        ''' Backing field for the ISelfResourceManageable flag. It is NonSerialized, and because VB
        ''' field initializers run in each constructor, a deserialized block also starts with it
        ''' True.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Private, so the flag can be read or set only through the ISelfResourceManageable
        ''' interface.
        ''' </summary>
        Private Property Braretix_Gpl_Model_Shapes_ISelfResourceManageable_ResourceManagementEnabled() As Boolean Implements Shapes.Blocks.ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the LimitedResourceProperty that CreateProperties registers under the key
        ''' "Index".
        ''' </summary>
        Public ReadOnly Property IndexProperty() As Shapes.LimitedResourceProperty Implements Shapes.Blocks.ILimitedResource.IndexProperty
            Get
                Return Me.Properties("Index")
            End Get
        End Property

        <PropertyVisibleInEditor(1)> _
        <System.ComponentModel.DisplayName("Number")> _
        <System.ComponentModel.Description("The output block number")> _
        <PropertyAllowUndefinedValue(False)> _
        Public Property Index() As Integer Implements Shapes.Blocks.ILimitedResource.Index
            Get
                ' Both the getter and the setter go through IndexProperty, so the resource binding
                ' is held in that property object rather than in a field of this block.
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                Me.IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Overridable, and CreateProperties passes its result to the Index property, so a subclass
        ''' that returns another type changes which resources Index can bind to.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType() As System.Type Implements Shapes.Blocks.ILimitedResource.ResourceType
            Get
                Return GetType(Braretix.Gpl.Model.Configuration.IP.BacnetIPFloatingOutputResource)
            End Get
        End Property

#End Region

#Region "Ports"

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PositionInput() As InputPort
            Get
                ' Position exists both as an input and as an output. The two are told apart only
                ' by which collection is searched.
                Return Me.InputPorts("Position")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PriorityInput() As Shapes.Blocks.InputPort
            Get
                Return Me.InputPorts("Priority")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PositionOutput() As OutputPort
            Get
                Return Me.OutputPorts("Position")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return Me.OutputPorts("Number")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OpenStateOutput() As OutputPort
            Get
                ' The keys here ("Open", "Close") differ from the property names and must match
                ' the names in CreatePorts.
                Return Me.OutputPorts("Open")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property CloseStateOutput() As OutputPort
            Get
                Return Me.OutputPorts("Close")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OpenPriorityOutput() As OutputPort
            Get
                Return Me.OutputPorts("OpenPriority")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ClosePriorityOutput() As OutputPort
            Get
                Return Me.OutputPorts("ClosePriority")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OpenOverrideSwitch() As OutputPort
            Get
                Return Me.OutputPorts("OpenOverrideSwitch")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OpenOverridePotentiometer() As OutputPort
            Get
                Return Me.OutputPorts("OpenOverridePotentiometer")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OpenEffectiveOutput() As OutputPort
            Get
                Return Me.OutputPorts("OpenEffectiveOutput")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property CloseOverrideSwitch() As OutputPort
            Get
                Return Me.OutputPorts("CloseOverrideSwitch")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property CloseOverridePotentiometer() As OutputPort
            Get
                Return Me.OutputPorts("CloseOverridePotentiometer")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property CloseEffectiveOutput() As OutputPort
            Get
                Return Me.OutputPorts("CloseEffectiveOutput")
            End Get
        End Property

#End Region

#Region "Properties"

        ''' <summary>
        ''' Reports that this block keeps a fixed port set instead of creating ports dynamically.
        ''' </summary>
        Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements Shapes.Blocks.IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                Dim returnValue As String = String.Empty
                ' TryCast yields Nothing both when no resource is assigned and when the resource
                ' is of another type, and both cases show as "Unconfigured".
                Dim floatingOutputResource As Configuration.IP.BacnetIPFloatingOutputResource = TryCast(Me.IndexProperty.Resource, Configuration.IP.BacnetIPFloatingOutputResource)

                If IsNothing(floatingOutputResource) Then
                    returnValue = "Unconfigured"
                Else
                    Dim openOutput As Configuration.IP.BacnetIPHardwareOutputResource = floatingOutputResource.GetOpenOutputResource()
                    Dim closeOutput As Configuration.IP.BacnetIPHardwareOutputResource = floatingOutputResource.GetCloseOutputResource()

                    ' Only when both hardware outputs are missing is the short message shown. A
                    ' single missing side is reported per side below.
                    If IsNothing(openOutput) AndAlso IsNothing(closeOutput) Then
                        returnValue = "Outputs not set"
                    Else
                        ' Example: open output displays index 3 and close output is Nothing, so
                        ' the result is "Close: Not set  Open: 3". Close is always listed first,
                        ' followed by two spaces.
                        Dim openOutputIndex As String = If(IsNothing(openOutput), "Not set", openOutput.GetIndexToDisplay().ToString())
                        Dim closeOutputIndex As String = If(IsNothing(closeOutput), "Not set", closeOutput.GetIndexToDisplay().ToString())
                        returnValue = String.Format("Close: {0}  Open: {1}", closeOutputIndex, openOutputIndex)
                    End If
                End If

                Return returnValue
            End Get
        End Property

        ''' <summary>
        ''' Turns off automatic priority assignment for this block's input ports.
        ''' </summary>
        Public Overrides ReadOnly Property AllowInputPortPriorityAutoAssignation() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' CreatePorts runs first because every format assignment below finds its port by name.
        ''' </summary>
        Public Sub New()

            Me.CreatePorts()
            Me.OpenStateOutput.Format = New Shapes.Blocks.BooleanFormat()
            Me.CloseStateOutput.Format = New Shapes.Blocks.BooleanFormat()

            ' Override switches use the shared override-switch enumeration, potentiometers show
            ' percentage units, and effective outputs are shown as Booleans, for both the open and
            ' the close side.
            Me.OpenOverrideSwitch.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.OverrideSwitch")
            Me.OpenOverridePotentiometer.Format = New EngineeringUnitsFormat(Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Percentage))
            Me.OpenEffectiveOutput.Format = New Shapes.Blocks.BooleanFormat()
            Me.CloseOverrideSwitch.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.OverrideSwitch")
            Me.CloseOverridePotentiometer.Format = New EngineeringUnitsFormat(Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Percentage))
            Me.CloseEffectiveOutput.Format = New Shapes.Blocks.BooleanFormat()

            ' Both priority outputs share the standard priority enumeration format.
            Me.OpenPriorityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
            Me.ClosePriorityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")

            Me.Width = 120
        End Sub

        ''' <summary>
        ''' Constructor for deserialization.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Rebuilds the ports after the base has been restored. No formats or width are set on
            ' this path.
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub


        ''' <summary>
        ''' Registers the Index property under the key that IndexProperty reads back, typed by
        ''' ResourceType, with AutoAssign switched off.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            MyBase.Properties.Add(New Shapes.LimitedResourceProperty("Index", Me.ResourceType()))
            IndexProperty.AutoAssign = False
        End Sub

#End Region

        ''' <summary>
        ''' Private rather than an override, and called from both constructors. Close ports are
        ''' added before their Open counterparts throughout.
        ''' </summary>
        Private Sub CreatePorts()

            Me.InputPorts.Add(New InputPort(Me, "Position", Shapes.Blocks.PortType.Signal, False))
            Me.InputPorts.Add(New InputPort(Me, "Priority", Shapes.Blocks.PortType.Signal, False, 1))
            Me.OutputPorts.Add(New OutputPort(Me, "Position", Shapes.Blocks.PortType.Signal, False))
            Me.OutputPorts.Add(New OutputPort(Me, "Number", Shapes.Blocks.PortType.Signal, False))
            Me.OutputPorts.Add(New OutputPort(Me, "Close", Shapes.Blocks.PortType.Signal, False))
            Me.OutputPorts.Add(New OutputPort(Me, "Open", Shapes.Blocks.PortType.Signal, False))
            Me.OutputPorts.Add(New OutputPort(Me, "ClosePriority", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "OpenPriority", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "CloseOverrideSwitch", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "CloseOverridePotentiometer", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "CloseEffectiveOutput", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "OpenOverrideSwitch", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "OpenOverridePotentiometer", Shapes.Blocks.PortType.Signal))
            Me.OutputPorts.Add(New OutputPort(Me, "OpenEffectiveOutput", Shapes.Blocks.PortType.Signal))

            ' Priority defaults to 16, and the Position input is registered as the conditional
            ' link for that default.
            Me.PriorityInput.DefaultValue = New DefaultValueInfo(16)
            Me.PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.PositionInput)

            ' The Position output is marked as the block's primary output.
            Me.PositionOutput.SetIsPrimary(True)

            ' Only Position (input and output), Close and Open remain visible. Number, Priority
            ' and all priority, override and effective outputs are hidden.
            Me.NumberOutput.Visible = False
            Me.PriorityInput.Visible = False

            Me.OpenPriorityOutput.Visible = False
            Me.ClosePriorityOutput.Visible = False

            Me.OpenOverrideSwitch.Visible = False
            Me.OpenOverridePotentiometer.Visible = False
            Me.OpenEffectiveOutput.Visible = False

            Me.CloseOverrideSwitch.Visible = False
            Me.CloseOverridePotentiometer.Visible = False
            Me.CloseEffectiveOutput.Visible = False
        End Sub

#Region "Methods"

        ''' <summary>
        ''' Both checks ask whether the port has a physical connection.
        ''' </summary>
        Public Function IsPositionInputConnected() As Boolean
            Return Me.PositionInput.IsConnectedPhysically()
        End Function

        Public Function IsPriorityConnected() As Boolean
            Return Me.PriorityInput.IsConnectedPhysically()
        End Function

        ''' <summary>
        ''' The clone receives its own ports from its constructor, and then CopyShapeProperties
        ''' copies this block's shape properties onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shapes.Shape
            Dim newBlock As New BacnetIPFloatingOutput()
            Me.CopyShapeProperties(newBlock)
            Return newBlock
        End Function

        ''' <summary>
        ''' Releases whatever resource the Index property currently holds.
        ''' </summary>
        Public Sub DeattachFromResource(ByVal resource As Configuration.ConfigurableResource) Implements Shapes.Blocks.IResourceDrivenContent.DeattachFromResource
            Me.IndexProperty.ReleaseResource()
        End Sub

        ''' <summary>
        ''' Does nothing when no resource is given or the block is not yet in a document. The
        ''' resource has to be a BacnetIPFloatingOutputResource for the casts below to succeed.
        ''' </summary>
        Public Sub UpdateContent(ByVal resource As Configuration.ConfigurableResource) Implements Shapes.Blocks.IResourceDrivenContent.UpdateContent

            If Not resource Is Nothing AndAlso Not Me.Document Is Nothing Then

                ' Follows the floating resource to its IO module resource, then to the module
                ' registered for that ModuleId, and reads whether the module supports HOA.
                Dim isHoaEnabled As Boolean = Braretix.Gpl.Model.Configuration.IP.BacnetIPIOModuleManager.GetModuleFromId(DirectCast(resource, Braretix.Gpl.Model.Configuration.IP.BacnetIPFloatingOutputResource).GetIOModuleResource().ModuleId.Value).SupportsHOA
                ' Without HOA support, the six override and effective outputs become program-only.
                ' With support, that flag is cleared again, so a later call can undo an earlier
                ' one.
                Me.OpenOverrideSwitch.SetProgramOnly(Not isHoaEnabled)
                Me.OpenOverridePotentiometer.SetProgramOnly(Not isHoaEnabled)
                Me.OpenEffectiveOutput.SetProgramOnly(Not isHoaEnabled)
                Me.CloseOverrideSwitch.SetProgramOnly(Not isHoaEnabled)
                Me.CloseOverridePotentiometer.SetProgramOnly(Not isHoaEnabled)
                Me.CloseEffectiveOutput.SetProgramOnly(Not isHoaEnabled)

                ' Pushes the current Close and Open state formats to the matching hardware
                ' outputs, so that a refreshed resource picks up formats already chosen on the
                ' block.
                ChangeCloseOpenOutputResourceFormat(CType(resource, Braretix.Gpl.Model.Configuration.IP.BacnetIPFloatingOutputResource), True, Me.CloseStateOutput.Format)
                ChangeCloseOpenOutputResourceFormat(CType(resource, Braretix.Gpl.Model.Configuration.IP.BacnetIPFloatingOutputResource), False, Me.OpenStateOutput.Format)
            End If
        End Sub

        ''' <summary>
        ''' The base handler runs first. After that, only format changes on the Close or Open state
        ''' port are forwarded to the hardware output resources.
        ''' </summary>
        Protected Overrides Sub OnPortFormatChanged(ByVal e As Shapes.Blocks.PortFormatChangedEventArgs)
            MyBase.OnPortFormatChanged(e)

            If e.Port Is Me.CloseStateOutput Then
                ChangeCloseOpenOutputResourceFormat(Me.IndexProperty.Resource, True, e.NewFormat)
            ElseIf e.Port Is Me.OpenStateOutput Then
                ChangeCloseOpenOutputResourceFormat(Me.IndexProperty.Resource, False, e.NewFormat)
            End If
        End Sub

        ''' <summary>
        ''' Copies a state-port format onto the close or open hardware output resource of the given
        ''' floating resource.
        ''' </summary>
        Private Sub ChangeCloseOpenOutputResourceFormat(ByVal resource As Braretix.Gpl.Model.Configuration.IP.BacnetIPFloatingOutputResource, ByVal isCloseOutput As Boolean, ByVal newFormat As Shapes.Blocks.PortFormat)

            ' Each side checks only its own stored output value. Example: with isCloseOutput True
            ' and CloseOutput -1, the first bracket is False and nothing happens. With
            ' isCloseOutput False and OpenOutput 5, both brackets are True and the update
            ' proceeds.
            If Not resource Is Nothing AndAlso (Not isCloseOutput OrElse resource.CloseOutput.Value <> -1) AndAlso (isCloseOutput OrElse resource.OpenOutput.Value <> -1) Then

                Dim outputResource As Braretix.Gpl.Model.Configuration.IP.BacnetIPHardwareOutputResource

                ' While deserializing, the hardware resource is looked up by type and stored value
                ' through the resource manager rather than through the GetCloseOutputResource and
                ' GetOpenOutputResource helpers.
                If (Me.Deserializing) Then
                    If (isCloseOutput) Then
                        outputResource = CType(resource.ResourceManager.GetResourceInfo(GetType(Braretix.Gpl.Model.Configuration.IP.BacnetIPHardwareOutputResource), resource.CloseOutput.Value), Braretix.Gpl.Model.Configuration.IP.BacnetIPHardwareOutputResource)

                    Else
                        outputResource = CType(resource.ResourceManager.GetResourceInfo(GetType(Braretix.Gpl.Model.Configuration.IP.BacnetIPHardwareOutputResource), resource.OpenOutput.Value), Braretix.Gpl.Model.Configuration.IP.BacnetIPHardwareOutputResource)
                    End If

                    ' The lookup can return Nothing, in which case the format is silently left
                    ' unchanged.
                    If (Not outputResource Is Nothing) Then

                        outputResource.ResourceFormat = newFormat
                    End If
                Else

                    ' Outside deserialization, the floating resource's own helpers resolve the
                    ' chosen side.
                    If isCloseOutput Then
                        outputResource = resource.GetCloseOutputResource()
                    Else
                        outputResource = resource.GetOpenOutputResource()
                    End If

                    ' A side that resolves to Nothing keeps its existing format, just as in the
                    ' deserializing branch.
                    If (Not outputResource Is Nothing) Then
                        outputResource.ResourceFormat = newFormat
                    End If
                End If
            End If
        End Sub

#End Region

    End Class

#End Region

#End Region

End Namespace
