Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Runtime.Serialization

Namespace Compilation.StackBased
    ''' <summary>
    ''' Represents a block that is used to represent the output of a composite block
    ''' </summary>
    ''' <remarks></remarks>
    Public Class OutputBuffer
        Inherits Block

        Private m_ExportedOutput As ExportedOutputPort

        ''' <summary>
        ''' Gets the programmatic name of the Output Buffer.
        ''' </summary>
        ''' <value></value>
        ''' <returns>The Programmatic name, which is "Output Buffer"</returns>
        ''' <remarks>The programmatic name is not careted for non localization.</remarks>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Output Buffer"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            ' This block has no image of its own.
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the port that is exported by this output buffer
        ''' </summary>
        ''' <value></value>
        ''' <returns>The port exported by this buffer</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ExportedOutput() As ExportedOutputPort
            Get
                Return m_ExportedOutput
            End Get
        End Property

        ''' <summary>
        ''' Gets whether this block requires at least one connection to be considered valid
        ''' </summary>
        ''' <returns>True of at least one connection is required, otherwise false
        ''' </returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property RequiresAtLeastOneConnection() As Boolean
            Get
                ' An unconnected buffer does not fail the at-least-one-connection check.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Always False, and the setter is ignored, so no automatic debug point is ever generated
        ''' for this block.
        ''' </summary>
        Public Overrides Property CanGenerateAutomaticDebugPoint() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
                ' no effect
            End Set
        End Property

        Public Sub New(ByVal output As ExportedOutputPort)
            m_ExportedOutput = output

            ' Both ports take the exported port's type, so the buffer accepts and offers exactly
            ' that type. output must not be Nothing here.
            InputPorts.Add(New InputPort(Me, "Input", output.Type, False))
            OutputPorts.Add(New OutputPort(Me, "Output", output.Type, False))
        End Sub

        ''' <summary>
        ''' m_ExportedOutput is not restored by this constructor, so ExportedOutput is Nothing on a
        ''' deserialized instance.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            ' The clone refers to the same ExportedOutputPort instance and gets new ports built
            ' from its type; the shape properties are then copied onto it.
            Dim output As New OutputBuffer(m_ExportedOutput)
            CopyShapeProperties(output)
            Return output
        End Function

        Public Overrides Sub CopyShapeProperties(ByVal toShape As Shape)
            MyBase.CopyShapeProperties(toShape)
        End Sub
    End Class
End Namespace
