' Provides an abstract composite block that exports Module, Number and Priority inputs. It turns
' Number, and Module when UseModule is True, into a computed value held by m_NumberBlock, and lets
' subclasses add exported inputs and outputs backed by memory element writer and reader blocks.
' CreatePorts runs in both constructors and must come before CreateMemoryElementInput or
' CreateMemoryElementOutput, which read m_NumberBlock and PriorityInput. Each added input feeds a
' GenericMemoryElementWriter, and each added output is fed by a GenericMemoryElementReader,
' optionally through a bit-extraction chain; all of them share the computed number. The file also
' defines those two plain writer and reader blocks, each with a MemoryElement integer property.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

<Serializable()> _
Public MustInherit Class GenericMemoryElementBlock
    Inherits CompositeBlock
    Implements IGenericBlock

    ''' <summary>
    ''' Subclasses return the type reported through IGenericBlock.
    ''' </summary>
    Public MustOverride Function GetPrimeBlockType() As Type Implements IGenericBlock.GetPrimeBlockType
    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.Generics
        End Get
    End Property

    ''' <summary>
    ''' True only while CreateMemoryElementInput or CreateMemoryElementOutput is building ports; not
    ''' serialized.
    ''' </summary>
    <NonSerialized()> Private m_CreatingPorts As Boolean
    ''' <summary>
    ''' The Subtract block whose first output feeds the Number input of every writer and reader;
    ''' CreatePorts assigns it, and it is Nothing before that runs.
    ''' </summary>
    <NonSerialized()> Private m_NumberBlock As Block
    ''' <summary>
    ''' Set only by the serialization constructor, after CreatePorts.
    ''' </summary>
    <NonSerialized()> Private m_HasBeenDeserialized As Boolean

    <Browsable(False)> _
    Public ReadOnly Property NumberInput() As ExportedInputPort
        Get
            ' Looked up by name; the port exists once CreatePorts has run in the constructor.
            Return DirectCast(Me.InputPorts("Number"), ExportedInputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ModuleInput() As ExportedInputPort
        Get
            Return DirectCast(Me.InputPorts("Module"), ExportedInputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property PriorityInput() As ExportedInputPort
        Get
            Return DirectCast(Me.InputPorts("Priority"), ExportedInputPort)
        End Get
    End Property

    ''' <summary>
    ''' Overridable and read by CreatePorts during base construction, so an override must not depend
    ''' on fields of the derived class, whose initializers have not run yet at that point.
    ''' </summary>
    Protected Overridable ReadOnly Property UsePriority() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Selects which Number chain CreatePorts builds; the same construction-time caution as
    ''' UsePriority applies.
    ''' </summary>
    Protected Overridable ReadOnly Property UseModule() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        CreatePorts()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)

        CreatePorts()
        Me.m_HasBeenDeserialized = True
    End Sub

    Private Sub CreatePorts()
        ' The fixed order Module, Number, Priority makes InputPorts.Count 3 when subclasses start
        ' adding inputs, which CreateMemoryElementInput relies on for layout.
        CreateExportedInput("Module", PortType.Numeric, New Point(24, 36), Me.UseModule)
        CreateExportedInput("Number", PortType.Numeric, New Point(24, 132), True)
        CreateExportedInput("Priority", PortType.Numeric, New Point(24, 276))

        ' Priority is always hidden on the composite block, regardless of UsePriority.
        Me.PriorityInput.Visible = False

        Me.ModuleInput.SetProgramOnly(Not UseModule)
        Me.PriorityInput.SetProgramOnly(Not UsePriority)

        ' With a module, the chain computes ((Module shifted left by 16) OR (Number AND 65535))
        ' minus 65537, each constant coming from an InternalConstantNumeric block.
        If UseModule Then
            Dim leftShift As New LeftShift()
            Dim constant18 As New InternalConstantNumeric(16)
            Dim bitwiseAnd As New BitwiseAnd()
            Dim constant7FFF As New InternalConstantNumeric(65535)
            Dim bitwiseOr As New BitwiseOr()
            Dim subtract As New Subtract()
            Dim constant81FF As New InternalConstantNumeric(65537)

            leftShift.Location = New Point(144, 12)
            constant18.Location = New Point(24, 48)
            constant7FFF.Location = New Point(24, 144)
            bitwiseAnd.Location = New Point(144, 108)
            bitwiseOr.Location = New Point(264, 60)
            bitwiseOr.Width = 84
            subtract.Location = New Point(384, 60)
            subtract.Width = 84
            constant81FF.Location = New Point(300, 132)
            constant81FF.Width = 48

            Me.Shapes.Add(leftShift)
            Me.Shapes.Add(constant18)
            Me.Shapes.Add(bitwiseAnd)
            Me.Shapes.Add(constant7FFF)
            Me.Shapes.Add(bitwiseOr)
            Me.Shapes.Add(subtract)
            Me.Shapes.Add(constant81FF)

            ' Operand order matters for the shift and the subtraction: Module goes to input 0 of
            ' the shift with 16 at input 1, and the Or result goes to input 0 of the subtract with
            ' 65537 at input 1.
            CreateLink(ModuleInput, leftShift.InputPorts(0))
            CreateLink(constant18.OutputPorts(0), leftShift.InputPorts(1))
            CreateLink(leftShift.OutputPorts(0), bitwiseOr.InputPorts(0))
            CreateLink(NumberInput, bitwiseAnd.InputPorts(0))
            CreateLink(constant7FFF.OutputPorts(0), bitwiseAnd.InputPorts(1))
            CreateLink(bitwiseAnd.OutputPorts(0), bitwiseOr.InputPorts(1))
            CreateLink(bitwiseOr.OutputPorts(0), subtract.InputPorts(0))
            CreateLink(constant81FF.OutputPorts(0), subtract.InputPorts(1))

            ' Readers and writers take their number from this block's output, not from the Number
            ' port directly.
            Me.m_NumberBlock = subtract
        Else
            ' Without the Module input above it, Number is moved up to Top 84 instead of 132.
            NumberInput.Top = 84

            Dim subtract As New Subtract()
            Dim constant1 As New InternalConstantNumeric(1)

            subtract.Location = New Point(216, 60)
            constant1.Location = New Point(156, 96)
            constant1.Width = 36

            Me.Shapes.Add(subtract)
            Me.Shapes.Add(constant1)

            ' Without a module, the computed number is Number minus 1; for example, 5 becomes 4.
            CreateLink(NumberInput, subtract.InputPorts(0))
            CreateLink(constant1.OutputPorts(0), subtract.InputPorts(1))

            Me.m_NumberBlock = subtract
        End If
    End Sub

    Protected Overrides Sub OnIncomingLinkCreated(ByVal e As LinkCreatedEventArgs)
        'Empty Method.
        'Do nothing by overriding this method, in a sense, that we want 
        'to override the base BLock.Vap and BLock.Vop propagation logic.

    End Sub

    Protected Overrides Sub OnIncomingLinkRemoved(ByVal e As LinkRemovedEventArgs)
        'Emtpy Method.
        'Do nothing by overriding this method, in a sense, that we want 
        'to override the base BLock.Vap and BLock.Vop propagation logic.
    End Sub

    ''' <summary>
    ''' Adds one exported numeric input named name, routed into a new writer for memoryElement. The
    ''' writer's Number comes from m_NumberBlock, and its Priority comes from the hidden
    ''' PriorityInput only when usePriority is True.
    ''' </summary>
    Protected Sub CreateMemoryElementInput(ByVal name As String, ByVal memoryElement As Integer, ByVal usePriority As Boolean)
        Dim writer As New GenericMemoryElementWriter()
        Dim input As ExportedInputPort

        Me.m_CreatingPorts = True

        ' Each writer is spaced 84 below the previous one: with the three fixed ports, the first
        ' writer lands at y 192 + 84 = 276 and the next at 360, because each call adds one input.
        writer.Location = New Point(216, 192 + (InputPorts.Count - 2) * 84)
        writer.MemoryElement = memoryElement
        writer.Name = "Writer"

        input = CreateExportedInput(name, PortType.Numeric)
        ' The exported input is placed 48 below its writer's top edge, in the left column at x 24.
        input.Location = New Point(24, writer.Top + 48)
        Me.Shapes.Add(writer)

        CreateLink(input, writer.InputInput)
        CreateLink(Me.m_NumberBlock.OutputPorts(0), writer.NumberInput)
        If usePriority Then
            CreateLink(PriorityInput, writer.PriorityInput)
        End If
        ' IsInputUsingPriority later reads this visibility back, so it records whether priority
        ' was wired.
        writer.PriorityInput.Visible = usePriority

        Me.m_CreatingPorts = False
    End Sub

    Protected Sub CreateMemoryElementOutput(ByVal name As String, ByVal memoryElement As Integer)
        Me.CreateMemoryElementOutput(name, memoryElement, -1)
    End Sub

    ''' <summary>
    ''' Adds one exported numeric output fed by a reader of memoryElement. A bitShiftCount of -1, or
    ''' any value below 0, links the reader straight to the output. A count of 0 passes the reader
    ''' output through an And with 1. A positive count first right-shifts it by that many bits and
    ''' then applies the And with 1.
    ''' </summary>
    Protected Sub CreateMemoryElementOutput(ByVal name As String, ByVal memoryElement As Integer, ByVal bitShiftCount As Integer)
        Dim reader As New GenericMemoryElementReader()
        Dim output As ExportedOutputPort
        Dim currentY As Integer

        Me.m_CreatingPorts = True

        ' Each reader sits 36 below the last exported output's Top; the first output starts from
        ' 24, putting its reader at y 60 and, when linked directly, the output at y 84.
        If OutputPorts.Count > 0 Then
            currentY = DirectCast(OutputPorts(OutputPorts.Count - 1), ExportedOutputPort).Top
        Else
            currentY = 24
        End If

        reader.Location = New Point(516, currentY + 36)
        reader.MemoryElement = memoryElement
        reader.Name = "Reader"
        Me.Shapes.Add(reader)

        CreateLink(Me.m_NumberBlock.OutputPorts(0), reader.NumberInput)

        output = CreateExportedOutput(name, PortType.Numeric)

        If bitShiftCount > -1 Then
            If bitShiftCount = 0 Then
                Dim bitwiseAnd As New BitwiseAnd()
                Dim constant001 As New InternalConstantNumeric(1)

                bitwiseAnd.Location = New Point(804, reader.Top + 36)
                constant001.Location = New Point(660, bitwiseAnd.Top + 36)

                Me.Shapes.Add(bitwiseAnd)
                Me.Shapes.Add(constant001)

                CreateLink(reader.OutOutput, bitwiseAnd.InputPorts(0))
                CreateLink(constant001.OutputPorts(0), bitwiseAnd.InputPorts(1))
                CreateLink(bitwiseAnd.OutputPorts(0), output)

                output.Location = New Point(948, bitwiseAnd.Top + 24)
            Else
                Dim rightShift As New RightShift()
                ' The shift amount comes from an InternalConstantNumeric built from bitShiftCount,
                ' so each output has its own constant block.
                Dim bitShift As New InternalConstantNumeric(bitShiftCount)
                Dim bitwiseAnd As New BitwiseAnd()
                Dim constant001 As New InternalConstantNumeric(1)

                rightShift.Location = New Point(660, reader.Top + 24)
                bitShift.Location = New Point(516, rightShift.Top + 36)
                bitwiseAnd.Location = New Point(804, rightShift.Top + 36)
                constant001.Location = New Point(660, bitwiseAnd.Top + 36)

                Me.Shapes.Add(rightShift)
                Me.Shapes.Add(bitShift)
                Me.Shapes.Add(bitwiseAnd)
                Me.Shapes.Add(constant001)

                CreateLink(reader.OutOutput, rightShift.InputPorts(0))
                CreateLink(bitShift.OutputPorts(0), rightShift.InputPorts(1))
                CreateLink(rightShift.OutputPorts(0), bitwiseAnd.InputPorts(0))
                CreateLink(constant001.OutputPorts(0), bitwiseAnd.InputPorts(1))
                CreateLink(bitwiseAnd.OutputPorts(0), output)

                output.Location = New Point(948, bitwiseAnd.Top + 24)
            End If
        Else
            CreateLink(reader.OutOutput, output)
            output.Location = New Point(948, reader.Top + 24)
        End If

        Me.m_CreatingPorts = False
    End Sub

    ''' <summary>
    ''' Tells whether an added input's writer has its Priority port wired, by reading that writer's
    ''' PriorityInput visibility as set in CreateMemoryElementInput.
    ''' </summary>
    Public Function IsInputUsingPriority(ByVal input As ExportedInputPort) As Boolean
        If Not UsePriority Then
            Return False
        End If

        If Not InputPorts.Contains(input) Then
            Return False
        End If

        ' The three fixed ports have no writer behind them, so they answer False before the link
        ' lookup.
        If input Is NumberInput OrElse input Is PriorityInput OrElse input Is ModuleInput Then
            Return False
        End If

        ' Relies on the port's first outgoing link ending on a GenericMemoryElementWriter, which
        ' CreateMemoryElementInput sets up for every input it adds.
        Return DirectCast(input.GetOutgoingLinks()(0).ToPort.Block, GenericMemoryElementWriter).PriorityInput.Visible
    End Function

End Class

''' <summary>
''' Inner block that a GenericMemoryElementBlock links to each added input. It has Number, Priority
''' and Input ports in that fixed order, plus a MemoryElement integer property defaulting to 0.
''' </summary>
<SinglePlatformRequirement("Debug"), Serializable()> _
Public Class GenericMemoryElementWriter
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get

            Return "GenericMemoryElementWriter"
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property NumberInput() As InputPort
        Get
            Return DirectCast(Me.InputPorts("Number"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property PriorityInput() As InputPort
        Get
            Return DirectCast(Me.InputPorts("Priority"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property InputInput() As InputPort
        Get
            Return DirectCast(Me.InputPorts("Input"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property MemoryElementProperty() As IntegerProperty
        Get
            Return DirectCast(Me.Properties("MemoryElement"), IntegerProperty)
        End Get
    End Property

    <DCDescription("The memory element to read.")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    Public Property MemoryElement() As Integer
        Get
            Return CInt(Me.MemoryElementProperty.Value)
        End Get
        Set(ByVal value As Integer)
            Me.MemoryElementProperty.Value = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        CreatePorts()
    End Sub

    ''' <summary>
    ''' Ports are recreated on deserialization, in the same order as in the default constructor.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)

        CreatePorts()
    End Sub

    Protected Overrides Sub CreateProperties()
        MyBase.CreateProperties()
        ' Base properties are created first; MemoryElement is then added with value and default 0.
        Properties.Add(New IntegerProperty("MemoryElement", 0, 0))
    End Sub

    Private Sub CreatePorts()
        InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, False, 1))
        InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 2))
        InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 3))
    End Sub

    Public Overrides Function Clone() As Shape
        Dim shape As New GenericMemoryElementWriter()
        CopyShapeProperties(shape)
        Return shape
    End Function
End Class

''' <summary>
''' Inner block that supplies each added output of a GenericMemoryElementBlock through one Number
''' input and one Output, plus a MemoryElement integer property defaulting to 0.
''' </summary>
<SinglePlatformRequirement("Debug"), Serializable()> _
Public Class GenericMemoryElementReader
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get

            Return "GenericMemoryElementReader"
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property NumberInput() As InputPort
        Get
            Return DirectCast(Me.InputPorts("Number"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property OutOutput() As OutputPort
        Get
            Return DirectCast(Me.OutputPorts("Output"), OutputPort)
        End Get
    End Property

    <Browsable(False)> _
   Public ReadOnly Property MemoryElementProperty() As IntegerProperty
        Get
            Return DirectCast(Me.Properties("MemoryElement"), IntegerProperty)
        End Get
    End Property

    <DCDescription("The memory element to read.")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    Public Property MemoryElement() As Integer
        Get
            Return CInt(Me.MemoryElementProperty.Value)
        End Get
        Set(ByVal value As Integer)
            Me.MemoryElementProperty.Value = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        CreatePorts()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        CreatePorts()

    End Sub

    Protected Overrides Sub CreateProperties()
        MyBase.CreateProperties()
        Properties.Add(New IntegerProperty("MemoryElement", 0, 0))
    End Sub

    Private Sub CreatePorts()
        InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True, 1))
        OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Public Overrides Function Clone() As Shape
        ' A fresh instance creates its own ports in the constructor before CopyShapeProperties
        ' runs on it.
        Dim shape As New GenericMemoryElementReader()
        CopyShapeProperties(shape)
        Return shape
    End Function
End Class
End Namespace
