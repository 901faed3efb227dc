' Two debug-platform blocks, a reader and a writer, each extend the generic memory element base of
' the same kind by adding one numeric input port named FieldNumber. Both the designer constructor
' and the deserialization constructor call CreatePorts after the base constructor, so the port
' exists however the block is created. Clone goes through the parameterless constructor, so the
' copy gets a FieldNumber port built by its own CreatePorts before CopyShapeProperties is applied
' to it.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Shapes.Blocks.ShortStack

    <Serializable(), SinglePlatformRequirement("Debug")>
    Public Class GenericNetworkVariableMemoryElementReader
        Inherits GenericMemoryElementReader

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "GenericNetworkVariableMemoryElementReader"
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FieldNumberInput() As InputPort
            Get
                ' The lookup is by name, so this key must match the string passed in CreatePorts.
                Return InputPorts("FieldNumber")
            End Get
        End Property

        Public Sub New()
            MyBase.New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "FieldNumber", PortType.Numeric, False, 2))
        End Sub

        Public Overrides Function Clone() As Shape
            ' Building the copy through New gives it its own FieldNumber port from CreatePorts.
            Dim newBlock As New GenericNetworkVariableMemoryElementReader
            CopyShapeProperties(newBlock)
            Return newBlock
        End Function

    End Class

    <Serializable(), SinglePlatformRequirement("Debug")>
    Public Class GenericNetworkVariableMemoryElementWriter
        Inherits GenericMemoryElementWriter

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "GenericNetworkVariableMemoryElementWriter"
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FieldNumberInput() As InputPort
            Get
                Return InputPorts("FieldNumber")
            End Get
        End Property

        Public Sub New()
            MyBase.New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "FieldNumber", PortType.Numeric, False, 2))
        End Sub

        Public Overrides Function Clone() As Shape
            ' Same pattern as the reader: the copy's port comes from its own constructor.
            Dim newBlock As New GenericNetworkVariableMemoryElementWriter
            CopyShapeProperties(newBlock)
            Return newBlock
        End Function

    End Class

End Namespace
