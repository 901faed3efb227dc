' Models a generic BACnet floating output block in the Generics category. Its name is "Generic "
' followed by the BacnetFloatingOutputResource display name, and GetPrimeBlockType reports
' BacnetFloatingOutput. CreatePorts builds Number, Position and Priority inputs and Position,
' Close and Open outputs. It then wires dependencies so that the Position input and every output
' depend on the Number input. The class implements only IGenericBlock, yet it still carries an
' "Index" LimitedResourceProperty with AutoAssign off. Both constructors call CreatePorts; only
' the default one sets the width and the Boolean formats on Open and Close.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports RALNEZO.Shared.v1.Attributes
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet


Namespace Shapes.Blocks.Bacnet
    ''' <summary>
    ''' Generic Floating
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("Bacnet")>
    <SinglePlatformRequirement("Template:HardwareOutput")>
    <ContextualHelp(Help.Pages.html_page851)>
    Public Class GenericBacnetFloatingOutput
        Inherits Block
        Implements IGenericBlock

#Region "Properties"

        ''' <summary>
        ''' Provides programmatic name for this block
        ''' </summary>
        ''' <value>String representing programmatic name of this block</value>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' The name is always built from the resource type, never from a bound resource,
                ' even though the block has an Index property.
                Return "Generic " + ResourceManager.GetResourceDisplayName(GetType(BacnetFloatingOutputResource))
            End Get
        End Property

        ''' <summary>
        ''' Method to get Image for block
        ''' </summary>
        ''' <returns>Image representing block</returns>
        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("FloatingOutput")
        End Function

        <Browsable(False)>
        Public ReadOnly Property IndexProperty As LimitedResourceProperty
            Get
                ' DirectCast throws InvalidCastException if "Index" is not a
                ' LimitedResourceProperty. CreateProperties adds one of that type.
                Return DirectCast(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)>
        Public Property Index As Integer
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

        ''' <summary>
        ''' ResourceType and Index mirror ILimitedResource members, but this class does not declare
        ''' that it implements that interface.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ResourceType As Type

            Get
                Return GetType(BacnetFloatingOutputResource)
            End Get

        End Property

#Region "Pins"

        <Browsable(False)>
        Public ReadOnly Property NumberInput As InputPort
            Get
                Return InputPorts("Number")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PositionInput As InputPort
            Get
                Return InputPorts("Position")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PriorityInput As InputPort
            Get
                Return InputPorts("Priority")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PositionOutput As OutputPort
            Get
                Return OutputPorts("Position")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OpenStateOutput As OutputPort
            Get
                Return OutputPorts("Open")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CloseStateOutput As OutputPort
            Get
                Return OutputPorts("Close")
            End Get
        End Property

#End Region

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of <see cref="GenericBacnetFloatingOutput">GenericBacnetFloatingOutput</see> class
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' CreatePorts must run before the Open and Close formats are set, because those
            ' accessors look the ports up by name.
            CreatePorts()

            OpenStateOutput.Format = New BooleanFormat()
            CloseStateOutput.Format = New BooleanFormat()
            Width = 144
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="GenericBacnetFloatingOutput">GenericBacnetFloatingOutput</see> class.
        ''' This is used inside the Deserialization process.
        ''' </summary>
        ''' <param name="info">The SerializationInfo to fill with data. </param>
        ''' <param name="context">The destination (see StreamingContext) for this serialization.</param>
        ''' <remarks>This constructor is called during the deserialization process, when reading from the stream.</remarks>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' On the deserialization path, the ports are rebuilt, but no width or formats are
            ' assigned.
            MyBase.New(info, context)

            CreatePorts()
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Create some properties specific to this block.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetFloatingOutputResource)))
            DirectCast(Properties("Index"), LimitedResourceProperty).AutoAssign = False
        End Sub

        ''' <summary>
        ''' Create ports.
        ''' </summary>
        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True))
            InputPorts.Add(New InputPort(Me, "Position", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 1))

            OutputPorts.Add(New OutputPort(Me, "Position", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "Close", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "Open", PortType.Numeric, False))

            ' Priority defaults to 14 and lists the Position input among its conditional linked
            ' ports. This must come after both inputs exist.
            DirectCast(PriorityInput, InputPort).DefaultValue = New DefaultValueInfo(14.0)
            PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(PositionInput)

            ' Number is configured as dependency-only with a dependency offset of -1. It is also
            ' the port that the Position input and the outputs are made to depend on below.
            DirectCast(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            DirectCast(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1

            ' The Position input, and through the loop all three outputs, get Number as an input
            ' dependency. The loop runs after every Add call, so any output added below it would
            ' be left without this dependency.
            PositionInput.Configuration.InputDependencies.Add(NumberInput)
            For Each o As OutputPort In OutputPorts
                o.Configuration.InputDependencies.Add(NumberInput)
            Next

            ' The Position output is primary. The Priority input is hidden, so Number and Position
            ' are the visible inputs.
            PositionOutput.SetIsPrimary(True)

            PriorityInput.Visible = False
        End Sub

        ''' <summary>
        ''' These helpers report the physical connection state of the Position and Priority inputs
        ''' to callers outside the block.
        ''' </summary>
        Public Function IsPositionInputConnected() As Boolean
            Return PositionInput.IsConnectedPhysically
        End Function

        Public Function IsPriorityConnected() As Boolean
            Return PriorityInput.IsConnectedPhysically
        End Function

        ''' <summary>
        ''' Clones this shape
        ''' </summary>
        ''' <returns>Cloned shape</returns>
        Public Overrides Function Clone() As Shape
            ' Clone starts from a default instance, so the copy gets its ports, width and formats
            ' from that constructor before CopyShapeProperties transfers this block's properties.
            Dim clonedBlock = New GenericBacnetFloatingOutput()
            CopyShapeProperties(clonedBlock)

            Return clonedBlock
        End Function

        ''' <summary>
        ''' Through IGenericBlock, this links the generic block to BacnetFloatingOutput as its prime
        ''' block type.
        ''' </summary>
        Public Function GetPrimeBlockType() As Type Implements IGenericBlock.GetPrimeBlockType
            Return GetType(BacnetFloatingOutput)
        End Function

#End Region
    End Class

End Namespace
