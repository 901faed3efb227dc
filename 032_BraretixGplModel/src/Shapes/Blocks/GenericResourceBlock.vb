Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Interfaces
Imports Braretix.Gpl.Model.Shapes.Blocks.Values
Imports Braretix.Gpl.Model.Support
Imports RALNEZO.Shared
Imports Braretix.Gpl.Info

Namespace Shapes.Blocks

    ''' <summary>
    ''' The base class for all generic memory block shapes: GenericDelay, GenericMovingAverage, GenericMovingReset, GenericMovingSum.
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("AdvancedPlatforms")>
    <ContextualHelp(133)>
    Public MustInherit Class GenericResourceBlock
        Inherits Block
        Implements IGenericBlock

        ''' <summary>
        ''' List of inputs that do not have their input index defined but are not disconnected.
        ''' They are mainly the secondary inputs of composites.
        ''' NOTE: will not contain any input that a GenericBlock is allowed to disconnect.
        ''' </summary>
        <NonSerialized>
        Private m_ListOfInputsNotNeedingIndex As List(Of InputPort)

#Region "Members for IGenericBlock interface"

        ''' <summary>
        ''' Inheriting blocks must indicate the type of data that will enter and exit their Input and Output ports.
        ''' </summary>
        <Browsable(False)>
        Public MustOverride ReadOnly Property InputMemoryElement As Integer

        ''' <summary>
        ''' Same contract as InputMemoryElement, applied to the data leaving the Output port.
        ''' </summary>
        <Browsable(False)>
        Public MustOverride ReadOnly Property OutputMemoryElement As Integer

        ''' <summary>
        ''' Accessor to the input port that specifies the index of the Input or Output of types float, Boolean or Integer.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property NumberInput As InputPort
            Get
                Return CType(InputPorts("Number"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Accessor to an input port that specifies the Input of types float, Boolean or Integer.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property InputInput As InputPort
            Get
                Return CType(InputPorts("Input"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Accessor to an output port that specifies the Output of types float, Boolean or Integer.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutOutput As OutputPort
            Get
                Return CType(OutputPorts("Output"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' List of inputs that do not have their input index defined but are not disconnected.
        ''' They are mainly the secondary inputs of composites.
        ''' NOTE: will not contain any input that a GenericBlock is allowed to disconnect.
        ''' </summary>
        <Browsable(False)>
        Public Property ListOfInputsNotNeedingIndex As List(Of InputPort)
            Get
                ' The backing field is NonSerialized and no constructor assigns it. This returns
                ' Nothing on a new or deserialized block until a caller sets a list.
                Return Me.m_ListOfInputsNotNeedingIndex
            End Get
            Set(ByVal value As List(Of InputPort))
                Me.m_ListOfInputsNotNeedingIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Each derived block names its own prime block type; the base supplies none.
        ''' </summary>
        Public MustOverride Function GetPrimeBlockType() As Type Implements IGenericBlock.GetPrimeBlockType

#End Region

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

#Region "Constructors"

        ''' <summary>
        ''' Creates a new GenericResourceBlock.
        ''' </summary>
        Public Sub New()

            ' Ports are created in the base constructor, before any derived constructor body runs,
            ' so derived blocks can use the port accessors from their own constructors.
            CreatePorts()

        End Sub

        ''' <summary>
        ''' Creates a new GenericResourceBlock based on data.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

            ' Deserialized blocks rebuild the same three ports after the base restores its data.
            CreatePorts()

        End Sub

        ''' <summary>
        ''' Creates mandatory ports according to block type.
        ''' </summary>
        Private Sub CreatePorts()

            ' These names are the keys used by NumberInput, InputInput and OutOutput. Renaming a
            ' port here breaks those accessors at run time rather than at compile time.
            InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True, 1))
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 2))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))

        End Sub

#End Region

        ''' <summary>
        ''' Return True if either the Input or the Output is connected.
        ''' </summary>
        Public Overridable Function IsBlockConnected() As Boolean

            ' Or evaluates both operands, so both ports must exist. With Boolean operands the
            ' result is the same as OrElse.
            Return InputInput.IsConnectedPhysically Or
                   OutOutput.IsConnectedPhysically

        End Function


        ''' <summary>
        ''' Return True if the Input is connected.
        ''' </summary>
        Public Overridable Function IsInputConnected() As Boolean

            Return InputInput.IsConnectedPhysically

        End Function

        ''' <summary>
        ''' Return True if the Output is connected.
        ''' </summary>
        Public Overridable Function IsOutputConnected() As Boolean

            Return OutOutput.IsConnectedPhysically

        End Function

        ''' <summary>
        ''' Return True if both the Input and the Output are connected.
        ''' </summary>
        Public Overridable Function IsInputAndOutputConnected() As Boolean

            ' And evaluates both operands. The result is True only when Input and Output are both
            ' physically connected.
            Return InputInput.IsConnectedPhysically And
                   OutOutput.IsConnectedPhysically

        End Function

    End Class

End Namespace
