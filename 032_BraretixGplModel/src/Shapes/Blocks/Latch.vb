' Builds a latch as a composite block whose inner network holds four child blocks: an Xor, an
' internal constant, a Switch and a NotEqual. CreateBlocks wires them to exported Set and Reset
' inputs and an exported Output. The Xor of Set and Reset drives the Switch's Select input, and
' NotEqual compares Set with the constant to feed the On input. The Switch output loops back into
' its own Off input and also drives Output. That same Switch output is linked to a
' persistent-value resource whose Enabled flag Persist reads and writes, and Clone carries Persist
' over explicitly.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
    ''' <summary>
    ''' Composite latch block; its internal view holds the generated network, rebuilt by each
    ''' constructor.
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(109)> _
    Public Class Latch
        Inherits CompositeBlock
        Implements IPersistentValue

#Region " Fields "

        ''' <summary>
        ''' Determine if the block should manage the resources itself.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region "Specific Shape Properties"

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Latch"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("Latch")
        End Function


        ''' <summary>
        ''' Get the specified category for the current block.
        ''' </summary>
        ''' <returns>The block's category.</returns>
        ''' <remarks>Overriden to specify a Category for a Block.</remarks>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property 'Category

#End Region

#Region " IPersistentValue Implements "

        ''' <summary>
        ''' Persist has no field of its own: it reads and writes the Enabled flag of the
        ''' PersistentValueIndex resource property.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DefaultValue(False)> _
        <CompilationTrigger()> _
        Public Property Persist() As Boolean Implements IPersistentValue.Persist
            Get
                Return Me.PersistentValueIndexProperty.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me.PersistentValueIndexProperty.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Return the persistent value resource index.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PersistentValueIndexProperty() As LimitedResourceProperty
            Get
                ' The key must match the name registered in CreateProperties, and CreateBlocks
                ' uses this property before any child block is added.
                Return DirectCast(Me.Properties("PersistentValueIndex"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Zero-based index of the persistent-value resource, converted with CInt from the
        ''' property's stored value.
        ''' </summary>
        Friend ReadOnly Property PersistentValueIndex() As Integer Implements IPersistentValue.PersistentValueIndex
            Get
                Return CInt(Me.PersistentValueIndexProperty.Value)
            End Get
        End Property

#End Region

#Region " ISelfResourceManageable Implements "

        ''' <summary>
        ''' Private implementation backed by a NonSerialized field that every constructor resets to
        ''' True.
        ''' </summary>
        Private Property ResourceManagementEnabledImpl() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region

#Region "Constructor/Destructor"

        ''' <summary>
        ''' CreateBlocks must run first: OutputPorts(0) is the exported Output it creates, and only
        ''' after that can it get the boolean format.
        ''' </summary>
        Public Sub New()
            CreateBlocks()
            Me.OutputPorts(0).Format = New BooleanFormat()
        End Sub

        ''' <summary>
        ''' Rebuilds the inner network after base deserialization; the boolean output format is not
        ''' set on this path.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

#End Region

#Region " Public methods "

        ''' <summary>
        ''' CreateBlocks calls PersistentValueIndexProperty, so this property must already exist
        ''' when the constructors call CreateBlocks.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("PersistentValueIndex", GetType(PersistentValueResource), False, True))
        End Sub

#End Region

#Region " Private methods "

        Public Sub CreateBlocks()

            Dim xorBlock As New [Xor]
            Dim ConstNumBlock As New InternalConstantNumeric
            Dim switchBlock As New [Switch]
            Dim notEqualBlock As New NotEqual

            ' What is persisted is the Switch output, which is also the latch's Output.
            Me.PersistentValueIndexProperty.LinkToPortForPersistence(switchBlock.OutputPorts(0))

            ' The points place the exported ports inside the composite's internal drawing; Set and
            ' Reset sit on the left, 12 units apart.
            Me.CreateExportedInput("Set", PortType.Numeric, New Point(144, 240), True)
            Me.CreateExportedInput("Reset", PortType.Numeric, New Point(144, 252), True)
            Me.CreateExportedOutput("Output", PortType.Numeric, New Point(648, 156), True)

            ' Set xor Reset selects the switch, so the selection changes only when exactly one of
            ' the two inputs is nonzero.
            Block.CreateLink(xorBlock.OutputPorts("Output"), switchBlock.InputPorts("Select"))
            Block.CreateLink(ConstNumBlock.OutputPorts("Output"), notEqualBlock.InputPorts("Input2"))
            ' Feedback: the switch's previous output is offered again on Off, so choosing Off
            ' reproduces the last value.
            Block.CreateLink(switchBlock.OutputPorts("Output"), switchBlock.InputPorts("Off"))
            Block.CreateLink(switchBlock.OutputPorts("Output"), Me.OutputPorts("Output"))

            ' The value offered on On is whether Set differs from the constant.
            Block.CreateLink(notEqualBlock.OutputPorts("Output"), switchBlock.InputPorts("On"))
            Block.CreateLink(Me.InputPorts("Set"), xorBlock.InputPorts("Input1"))
            Block.CreateLink(Me.InputPorts("Set"), notEqualBlock.InputPorts("Input1"))
            Block.CreateLink(Me.InputPorts("Reset"), xorBlock.InputPorts("Input2"))

            ' Add all blocks to the current composite block.
            xorBlock.Bounds = New Rectangle(264, 216, 96, 61)
            ' The bounds only lay out the internal view; the links above do not depend on them.
            ConstNumBlock.Bounds = New Rectangle(144, 168, 48, 12)
            switchBlock.Bounds = New Rectangle(492, 132, 96, 73)
            notEqualBlock.Bounds = New Rectangle(264, 132, 96, 61)

            ' Adding the children to Shapes makes them part of the composite; until then they
            ' exist only through the links.
            Me.Shapes.Add(xorBlock)
            Me.Shapes.Add(ConstNumBlock)
            Me.Shapes.Add(switchBlock)
            Me.Shapes.Add(notEqualBlock)

        End Sub

#End Region

        ''' <summary>
        ''' The default constructor builds a fresh inner network for the clone.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim cloned As New Latch()
            CopyShapeProperties(cloned)
            ' Persist is assigned explicitly after the shape properties are copied, so the clone's
            ' persistent-value property ends up with the same Enabled state.
            cloned.Persist = Me.Persist

            Return cloned
        End Function

    End Class 'Latch
End Namespace
