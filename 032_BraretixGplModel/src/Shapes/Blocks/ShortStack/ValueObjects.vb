' Defines diagram blocks bound to numbered controller resources: an abstract value block with
' numeric and boolean variants, and a PID loop block. Each block reaches its resource through an
' "Index" property that the concrete class registers in CreateProperties; Index and IndexProperty
' read and write that number. Both the parameterless and the serialization constructors call
' CreatePorts, so new and deserialized blocks get the same named ports, which the typed port
' properties then look up by name. Display names and the controller-specific flag come from the
' bound resource when one exists, with type-level fallbacks when it does not.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Shared.ComponentModel
Imports System.Drawing

Namespace Shapes.Blocks.ShortStack

    ''' <summary>
    ''' Abstract base for the numeric and boolean value blocks. It supplies the shared ports, the
    ''' Index binding and the controller-specific flag. Each subclass supplies ResourceType, the
    ''' "Index" property, its image and its display name.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("ShortStack")> _
    Public MustInherit Class ShortStackValueObject
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable, ILimitedResource

#Region "Properties"
        ''' <summary>
        ''' Kept out of serialized data. VB runs field initializers in every constructor, including
        ''' the serialization one, so a deserialized block also starts with management enabled.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True
#End Region


#Region "Shape appearance"

        ''' <summary>
        ''' Each subclass returns the resource type its Index refers to. This should match the type
        ''' the subclass passes to its LimitedResourceProperty in CreateProperties.
        ''' </summary>
        <Browsable(False)> _
        Public MustOverride ReadOnly Property ResourceType As System.Type Implements ILimitedResource.ResourceType

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Variable
            End Get
        End Property

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' This class never adds "Index" itself. The lookup depends on each subclass
                ' registering a LimitedResourceProperty under exactly that name.
                Return DirectCast(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <DirectMapping("Index")> _
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                ' Index keeps no copy of its own. The value held by IndexProperty is the only
                ' store and is converted with CInt on every read.
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

#End Region

#Region "Ports"

        <Browsable(False)> _
        Public ReadOnly Property InputInput As InputPort
            Get
                ' Ports are found by the names used in CreatePorts, so renaming a port there means
                ' changing the matching string here and in the other port properties.
                Return InputPorts("Input")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OutOutput As OutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return OutputPorts("Number")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("OutOfService")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Update As OutputPort
            Get
                Return OutputPorts("Update")
            End Get
        End Property

        ''' <summary>
        ''' Declared Private, so it can only be reached through the ISelfResourceManageable
        ''' interface and not through the block's own public members.
        ''' </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_ResourceManagementEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Whether the current object value is controller specific.
        ''' Controller specific values are managed independently when synchronizing.
        ''' </summary>
        ''' <value>
        ''' A <see cref="Boolean"/> indicating whether the current object value is controller specific.
        ''' </value>
        <DynamicBrowsable("CanDisplayControllerSpecific"), _
           DCDescription("Whether the current object value is controller specific. Controller specific values are managed independently when synchronizing."), _
           DefaultValue(False), DCCategory("General_CategoryAttribute_Design")> _
        Public Property ControllerSpecific As Boolean
            Get
                ' The flag is stored on the bound resource, not on the block. The cast expects the
                ' subclass's resource type to be a ShortStackObjectValueResource.
                Dim sr As ShortStackObjectValueResource = DirectCast(IndexProperty.Resource, ShortStackObjectValueResource)

                If sr Is Nothing Then
                    ' With no resource bound, the flag reads as False, which agrees with the
                    ' DefaultValue(False) attribute.
                    Return False
                Else
                    Return sr.ControllerSpecific.Value
                End If
            End Get
            Set(ByVal value As Boolean)
                Dim sr As ShortStackObjectValueResource = DirectCast(IndexProperty.Resource, ShortStackObjectValueResource)

                ' With no resource bound, the assignment is silently dropped, so reading the
                ' property back still gives False.
                If sr IsNot Nothing Then
                    sr.ControllerSpecific.Value = value
                    ' The resource is saved right after the flag changes, so the new value is
                    ' persisted on the resource as part of the assignment itself.
                    sr.ControllerSpecific.Save()
                End If
            End Set
        End Property

#End Region

        Public Sub New()
            ' Ports must exist before the last line of this constructor, because
            ' OutOfServiceOutput resolves the "OutOfService" port by name.
            CreatePorts()
            Me.Width = 120
            ' The out-of-service output is displayed as a boolean, while its port type stays
            ' Numeric.
            Me.OutOfServiceOutput.Format = New BooleanFormat
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' Ports are rebuilt here so a deserialized block has the same port set as a new one.
            ' The width and the boolean format applied in the parameterless constructor are not
            ' repeated on this path.
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' Of the five ports added here, only Input and Output stay visible. Number,
            ' OutOfService and Update are hidden at the end of this method.
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 2))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric))
            ' This runs after the Add calls because OutOutput looks the port up by name. Before
            ' they run, the lookup has nothing to find.
            OutOutput.SetIsPrimary(True)
            NumberOutput.Visible = False
            OutOfServiceOutput.Visible = False
            Update.Visible = False
        End Sub

        Public Function IsInputConnected() As Boolean

            ' The answer comes from the Input port's own physical connection state; the block
            ' keeps no flag of its own.
            Return InputInput.IsConnectedPhysically

        End Function

        Protected Function CanDisplayControllerSpecific() As Boolean

            ' The DynamicBrowsable attribute on ControllerSpecific names this method. Here it
            ' returns True for every value block.
            Return True

        End Function


    End Class

    ''' <summary>
    ''' Value block bound to a ShortStackNumericValueResource. Its main output keeps the default
    ''' numeric format.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("ShortStack"), ContextualHelp(800)> _
    Public Class ShortStackNumericValue
        Inherits ShortStackValueObject
#Region "Shape appearance"


        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' The resource's own display name is used only when the block has a document and a
                ' bound resource. Otherwise the generic name registered for
                ' ShortStackNumericValueResource is returned.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return CType(IndexProperty.Resource, ShortStackNumericValueResource).GetDefaultNameToDisplay
                Else
                    Return Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(GetType(ShortStackNumericValueResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image

            ' The image is chosen by a fixed key; the boolean variant uses "VariableBoolean"
            ' instead.
            Return GetBlockImage("VariableNumeric")

        End Function

        <Browsable(False)> _
        Public Overrides ReadOnly Property ResourceType As System.Type
            Get
                Return GetType(ShortStackNumericValueResource)
            End Get
        End Property

#End Region

        Public Sub New()
            MyBase.New()

            Me.Width = 120
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub CreateProperties()

            ' Registers the "Index" property before the base class adds its own properties. It is
            ' typed with the same resource type that ResourceType returns.
            Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackNumericValueResource)))
            MyBase.CreateProperties()

        End Sub

        Public Overrides Function Clone() As Shape

            ' The parameterless constructor builds fresh ports and formats for the copy.
            ' CopyShapeProperties then carries this block's settings onto it.
            Dim Block As New ShortStackNumericValue

            CopyShapeProperties(Block)

            Return Block

        End Function

    End Class

    ''' <summary>
    ''' Value block bound to a ShortStackBooleanValueResource. It differs from the numeric block
    ''' only in its resource type, image and output format.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("ShortStack"), ContextualHelp(804)> _
    Public Class ShortStackBooleanValue
        Inherits ShortStackValueObject
#Region "Shape appearance"


        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Same fallback as the numeric block: the resource's name needs both a document
                ' and a bound resource, otherwise the type's registered name is used.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return CType(IndexProperty.Resource, ShortStackBooleanValueResource).GetDefaultNameToDisplay
                Else
                    Return Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(GetType(ShortStackBooleanValueResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image

            Return GetBlockImage("VariableBoolean")

        End Function

        <Browsable(False)> _
        Public Overrides ReadOnly Property ResourceType As System.Type
            Get
                Return GetType(ShortStackBooleanValueResource)
            End Get
        End Property

#End Region

        Public Sub New()
            MyBase.New()

            Me.Width = 120

            ' Unlike the numeric block, the main output is displayed as a boolean. The port type
            ' is still Numeric.
            Me.OutOutput.Format = New BooleanFormat

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub CreateProperties()

            ' Typed with ShortStackBooleanValueResource, matching ResourceType, and registered
            ' before the base properties as in the numeric block.
            Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackBooleanValueResource)))
            MyBase.CreateProperties()

        End Sub

        Public Overrides Function Clone() As Shape

            ' The copy's ports and its boolean output format come from the constructor; the
            ' remaining settings come from CopyShapeProperties.
            Dim Block As New ShortStackBooleanValue

            CopyShapeProperties(Block)

            Return Block

        End Function
    End Class


    ''' <summary>
    ''' PID loop block that inherits Block rather than CollapsibleBlock. It repeats the Index
    ''' binding and resource-management pattern of the value blocks for ShortStackPidResource, with
    ''' its own fourteen inputs and five outputs.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("ShortStack"), ContextualHelp(1227)> _
    Public Class ShortStackPidLoop
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource

#Region "Properties"
        ''' <summary>
        ''' Not serialized. The initializer runs in both constructors, so a deserialized PID block
        ''' also starts with management enabled.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True
#End Region

#Region "Shape appearance"

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' The resource's display name is used when both a document and a bound resource
                ' exist. Otherwise the name registered for ShortStackPidResource is returned.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return CType(IndexProperty.Resource, ShortStackPidResource).GetDefaultNameToDisplay
                Else
                    Return Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(GetType(ShortStackPidResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image

            Return GetBlockImage("Pid")

        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                ' Listed under General, while the value blocks report Variable.
                Return BlockCategory.General
            End Get
        End Property

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' Resolves the "Index" property that this class's own CreateProperties adds.
                Return DirectCast(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <DirectMapping("Index")> _
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ResourceType As System.Type Implements ILimitedResource.ResourceType
            Get
                ' A fixed type, matching the one given to the Index property in CreateProperties.
                Return GetType(ShortStackPidResource)
            End Get
        End Property

        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_ResourceManagementEnabled = Value
            End Set
        End Property

#End Region

#Region "Ports"

        <Browsable(False)> _
        Public ReadOnly Property InputInput As InputPort
            Get
                ' Each port property looks up a name added in CreatePorts. The strings must stay
                ' identical in both places.
                Return InputPorts("Input")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SetpointInput As InputPort
            Get
                Return InputPorts("Setpoint")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property FeedbackInput As InputPort
            Get
                Return InputPorts("Feedback")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ProportionalBandInput As InputPort
            Get
                Return InputPorts("ProportionalBand")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IntegralTimeInput As InputPort
            Get
                Return InputPorts("IntegralTime")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DerivativeTimeInput As InputPort
            Get
                Return InputPorts("DerivativeTime")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DeadbandInput As InputPort
            Get
                Return InputPorts("Deadband")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property BiasInput As InputPort
            Get
                Return InputPorts("Bias")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RampTimeInput As InputPort
            Get
                Return InputPorts("RampTime")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SaturationTimeInput As InputPort
            Get
                Return InputPorts("SaturationTime")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property EnabledInput As InputPort
            Get
                Return InputPorts("Enabled")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SaturationTimeHighLimitEnableInput As InputPort
            Get
                Return InputPorts("SaturationTimeHighLimitEnable")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SaturationTimeLowLimitEnableInput As InputPort
            Get
                Return InputPorts("SaturationTimeLowLimitEnable")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ActionInput As InputPort
            Get
                Return InputPorts("Action")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SaturationStatusOutput As OutputPort
            Get
                Return OutputPorts("SaturationStatus")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OutputOutput As OutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return OutputPorts("Number")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property FaultOutput As OutputPort
            Get
                Return OutputPorts("Fault")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ReliabilityOutput As OutputPort
            Get
                Return OutputPorts("Reliability")
            End Get
        End Property

#End Region

        Public Sub New()
            CreatePorts()
            ' Wider than the value blocks, which use 120.
            Me.Width = 156

            ' The main output is shown in percent engineering units.
            Me.OutputOutput.Format = New EngineeringUnitsFormat(Units.EngineeringUnits.percent)
            Me.FaultOutput.Format = New BooleanFormat

            ' The reliability output is formatted with an enumeration fetched by name from the
            ' shared enumeration manager.
            Me.ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' Ports are recreated for deserialized blocks. The width and the three output formats
            ' from the parameterless constructor are not applied on this path.
            CreatePorts()
        End Sub

        Protected Overrides Sub CreateProperties()
            ' The only property this block registers. Its resource type matches ResourceType.
            Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackPidResource)))
        End Sub

        Private Sub CreatePorts()

            ' Inputs are added with a trailing number that rises from 1 to 14 in the order below.
            ' Keep that sequence in step if inputs are added or reordered.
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

            ' Five outputs are added. Output comes first and is made primary below.
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SaturationStatus", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))

            ' Set after all Add calls, since OutputOutput looks the port up by name.
            OutputOutput.SetIsPrimary(True)

            ' After these lines, only Input, Setpoint, Feedback and Enabled remain visible among
            ' the inputs, and only Output among the outputs.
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
            SaturationStatusOutput.Visible = False
            NumberOutput.Visible = False
            FaultOutput.Visible = False
            ReliabilityOutput.Visible = False
        End Sub

        Public Overrides Function Clone() As Shape

            ' The constructor supplies ports and output formats; CopyShapeProperties carries over
            ' the shape's settings.
            Dim Block As New ShortStackPidLoop
            CopyShapeProperties(Block)

            Return Block

        End Function


    End Class

End Namespace
