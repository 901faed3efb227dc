Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.ComponentModel
Namespace Shapes.Blocks
''' <summary>
''' Only Input must be connected; High and Low are optional. The output is numeric.
''' </summary>
<Serializable()>
<ContextualHelp(HelpId.LIMIT)>
Public Class Limit
    Inherits Block
    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            Return "Limit"
        End Get
    End Property
    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("Limit")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            ' Category is General, unlike the numeric blocks that use Math.
            Return BlockCategory.General
        End Get
    End Property

    ''' <summary>
    ''' Retrieves a reference to the input port of the limit block
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property InputInput() As IInputPort
        Get
            ' The lookups go by name, so these names must match the ones given in CreatePorts.
            Return InputPorts("Input")
        End Get
    End Property

    ''' <summary>
    ''' Retrieves a reference to the maximum input port of the limit block
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property HighInput() As IInputPort
        Get
            Return InputPorts("High")
        End Get
    End Property

    ''' <summary>
    ''' Retrieves a reference to the minimum input port of the limit block
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property LowInput() As IInputPort
        Get
            Return InputPorts("Low")
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the Limit class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        CreatePorts()

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the Limit class with serialized data.  
    ''' </summary>
    ''' <param name="info">The SerializationInfo that holds the serialized object data. </param>
    ''' <param name="context">The StreamingContext that contains contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        CreatePorts()
    End Sub
    ''' <summary>
    ''' Creation of input/output ports with their associated name and types
    ''' </summary>
    Private Sub CreatePorts()
        ' Priorities 3, 2 and 1 fix the order as Input, High, Low.
        InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 3))
        InputPorts.Add(New InputPort(Me, "High", PortType.Numeric, False, 2))
        InputPorts.Add(New InputPort(Me, "Low", PortType.Numeric, False, 1))

        OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub
    ''' <summary>
    ''' New Limit() already creates the three inputs and the output; shape properties are copied
    ''' onto it afterwards.
    ''' </summary>
    Public Overrides Function Clone() As Shape
        Dim newLimit As New Limit()
        CopyShapeProperties(newLimit)

        Return newLimit
    End Function
End Class
End Namespace
