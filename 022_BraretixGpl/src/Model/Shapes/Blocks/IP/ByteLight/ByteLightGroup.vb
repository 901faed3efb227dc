' Defines the diagram block that stands for one ByteLight group and links it, through its Index
' property, to a ByteLightGroupResource. The block owns a set of named input and output ports that
' CreatePorts builds in both constructors, and its port properties read them back by name. With
' the default alarm ports, every port except Input and Output starts hidden. The resource side
' drives the block through UpdateContent, which switches whether the trend log trigger input is
' program-only. When a resource is attached, its default name serves as the block's programmatic
' name.
Imports Braretix.Gpl.Model.CustomEnumerations
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.ByteLight
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Model.Shapes.Blocks.IP.ByteLight
    ''' <summary>
    ''' The ByteLightGroup block.
    ''' </summary>
    ''' <remarks>See <see cref="ByteLightGroupResource" /> for more details on this class.</remarks>
    <Serializable()> _
    <SinglePlatformRequirement("IP"), SinglePlatformRequirement("Template:ByteLightGroup"), ContextualHelp(12)> _
    Public Class ByteLightGroup
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource, IBacnetIPObject, IResourceDrivenContent

#Region "ISelfResourceManageable implementation"

        ''' <summary>
        ''' Backing flag for ISelfResourceManageable; it is True for new blocks and is left out of
        ''' serialization.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Uses the attached resource's default display name when the block is in a document and
        ''' its Index has a resource. Otherwise it falls back to the generic display name of the
        ''' ByteLightGroupResource type, so an unplaced block still has a name.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Dim name As String
                If (Not Document Is Nothing) AndAlso (Not IndexProperty.Resource Is Nothing) Then
                    ' DirectCast expects the index resource to be a ByteLightGroupResource, the
                    ' type given to the Index entry in CreateProperties.
                    name = DirectCast(IndexProperty.Resource, ByteLightGroupResource).GetDefaultNameToDisplay()
                Else
                    name = ResourceManager.GetResourceDisplayName(GetType(Configuration.IP.ByteLight.ByteLightGroupResource))
                End If
                Return name
            End Get
        End Property

        ''' <summary>
        ''' The "Index" entry created in CreateProperties and bound to ResourceType; it ties this
        ''' block to one ByteLightGroupResource.
        ''' </summary>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return Properties("Index")
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("ByteLight")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.IP
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the index through IndexProperty.Value.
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
        ''' Overridable, so a derived block can bind its index to another resource type.
        ''' CreateProperties passes this value when it builds the Index entry.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(Configuration.IP.ByteLight.ByteLightGroupResource)
            End Get
        End Property

        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                Me.m_ResourceManagementEnabled = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Always False: the port set is the fixed one built by CreatePorts.
        ''' </summary>
        Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Each port accessor looks its port up by the name used in CreatePorts, so renaming a port
        ''' there needs the matching change here.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InputInput() As InputPort
            Get
                Return InputPorts("Input")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PriorityInput() As InputPort
            Get
                Return InputPorts("Priority")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property FeedbackInput() As InputPort
            Get
                Return InputPorts("Feedback")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property TriggerBroadcastInput() As InputPort
            Get
                Return InputPorts("TriggerBroadcast")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property TriggerTrendLogInput() As InputPort
            Get
                Return InputPorts("TriggerTrendLog")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property AlarmInhibitInput() As InputPort
            Get
                Return InputPorts("AlarmInhibit")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return OutputPorts("Number")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutOfServiceOutput() As OutputPort
            Get
                Return OutputPorts("OutOfService")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PriorityOutput() As OutputPort
            Get
                Return OutputPorts("Priority")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property FaultOutput() As OutputPort
            Get
                Return OutputPorts("Fault")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ReliabilityOutput() As OutputPort
            Get
                Return OutputPorts("Reliability")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InAlarmOutput() As OutputPort
            Get
                Return OutputPorts("InAlarm")
            End Get
        End Property

        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                Return MyBase.ExtraInformation
            End Get
        End Property

        ''' <summary>
        ''' CreatePorts must run first, because the width and format settings below reach the ports
        ''' through the named accessors. Fault, OutOfService and InAlarm get boolean formats, while
        ''' Reliability and Priority get their BACnet enumeration formats.
        ''' </summary>
        Public Sub New()
            CreatePorts()
            Me.Width = 144
            Me.FaultOutput.Format = New Shapes.Blocks.BooleanFormat()
            Me.ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.OutOfServiceOutput.Format = New Shapes.Blocks.BooleanFormat()
            Me.PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
            Me.InAlarmOutput.Format = New Shapes.Blocks.BooleanFormat()
        End Sub

        ''' <summary>
        ''' Deserialization rebuilds the ports with CreatePorts. The width and port formats set in
        ''' the parameterless constructor are not applied on this path.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        ''' <summary>
        ''' Adds only the Index entry, bound to whatever ResourceType returns.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", ResourceType))
        End Sub

        ''' <summary>
        ''' Order matters here. The default value and conditional link for Priority are set only
        ''' after both Input and Priority exist. CreateAlarmInputPorts runs between the input adds,
        ''' and an override adds its ports at that point. TriggerTrendLog starts program-only until
        ''' UpdateContent reads the resource's trend log setting.
        ''' </summary>
        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "Input", PortType.Analog, False, 3))
            InputPorts.Add(New InputPort(Me, "Priority", PortType.Analog, False, 1))
            CreateAlarmInputPorts()
            InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.Analog, False, 5))
            InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Analog, False, 6))
            InputPorts.Add(New InputPort(Me, "AlarmInhibit", PortType.Analog, False, 7))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Analog))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Analog))
            OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Analog))
            OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Analog))
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Analog))
            OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Analog))
            OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.Analog))

            ' Priority defaults to 16, and Input is registered as a conditionally linked port of
            ' that default.
            Me.PriorityInput.DefaultValue = New DefaultValueInfo(16.0)
            Me.PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(InputInput)

            Me.PriorityInput.Visible = False
            Me.TriggerBroadcastInput.Visible = False
            Me.TriggerTrendLogInput.Visible = False
            Me.TriggerTrendLogInput.SetProgramOnly(True)

            Me.OutOutput.SetIsPrimary(True)
            Me.NumberOutput.Visible = False

            Me.OutOfServiceOutput.Visible = False
            Me.FaultOutput.Visible = False

            Me.ReliabilityOutput.Visible = False
            Me.PriorityOutput.Visible = False
            Me.InAlarmOutput.Visible = False
            Me.AlarmInhibitInput.Visible = False
        End Sub

        ''' <summary>
        ''' Default alarm input: a hidden Feedback port. FeedbackInput expects a port with that name
        ''' to exist.
        ''' </summary>
        Protected Overridable Sub CreateAlarmInputPorts()
            Me.InputPorts.Add(New InputPort(Me, "Feedback", PortType.Analog, False, 4))
            Me.FeedbackInput.Visible = False
        End Sub

        ''' <summary>
        ''' Cloning goes through the parameterless constructor, so the copy gets fresh ports, width
        ''' and formats; CopyShapeProperties then carries over the shape's properties.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim cloned As ByteLightGroup = New ByteLightGroup()
            CopyShapeProperties(cloned)
            Return cloned
        End Function

        ''' <summary>
        ''' Checks for a physical connection on the Priority input.
        ''' </summary>
        Public Function IsPriorityConnected() As Boolean
            Return Me.PriorityInput.IsConnectedPhysically()
        End Function

        ''' <summary>
        ''' Checks for a physical connection on the main Input port.
        ''' </summary>
        Public Function IsInputConnected() As Boolean
            Return Me.InputInput.IsConnectedPhysically()
        End Function

        Private Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
        End Sub

        ''' <summary>
        ''' Makes TriggerTrendLog program-only exactly when the resource does not generate a trend
        ''' log. A Nothing resource passes DirectCast and is ignored by the check, but a non-null
        ''' resource of another type makes DirectCast throw InvalidCastException.
        ''' </summary>
        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            Dim lightingGroupResource As ByteLightGroupResource = DirectCast(resource, ByteLightGroupResource)
            If (lightingGroupResource IsNot Nothing) Then
                Me.TriggerTrendLogInput.SetProgramOnly(Not lightingGroupResource.GenerateTrendLogProperty.Value)
            End If
        End Sub
    End Class
End Namespace
