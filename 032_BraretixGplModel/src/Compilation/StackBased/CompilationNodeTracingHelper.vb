' Renders a tree of compilation nodes as indented text for tracing, writing one line per node as
' the block name, a dot and a port name. Each public entry point creates a fresh builder. The two
' private writers then call each other recursively, walking each node and its children depth first
' and adding one space of indent per level.
Imports System.Text


Namespace Compilation.StackBased
    Public NotInheritable Class CompilationNodeTracingHelper
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Private builder that prefixes each line with one space per indent level and ends it with
        ''' a bare line feed rather than the platform newline.
        ''' </summary>
        Private Class IndentableStringBuilder
            Private m_Builder As New StringBuilder()
            Private m_IndentLevel As Integer = 0

            Public Sub New()
                Me.New(0)
            End Sub

            Public Sub New(indentLevel As Integer)
                m_IndentLevel = indentLevel
            End Sub

            Public Sub IncreaseIndentLevel()
                m_IndentLevel += 1
            End Sub

            Public Sub DecreaseIndentLevel()
                m_IndentLevel -= 1
            End Sub

            Public Property IndentLevel As Integer
                Get
                    Return m_IndentLevel
                End Get
                Set(value As Integer)
                    m_IndentLevel = value
                End Set
            End Property

            Public Sub AppendLineFormat(format As String, ParamArray args() As Object)

                ' A level of zero or less adds no padding. At level 3, the format "{0}.{1}" with
                ' "Pump" and "Out" yields three spaces, then "Pump.Out", then a line feed.
                If m_IndentLevel > 0 Then
                    m_Builder.Append(" "c, m_IndentLevel)
                End If

                m_Builder.AppendFormat(format, args)
                m_Builder.Append(vbLf)

            End Sub

            Public Overrides Function ToString() As String
                Return m_Builder.ToString()
            End Function
        End Class

        Private Shared Sub WriteNodesToBuilder(ByVal nodes As IEnumerable(Of CompilationNode), ByVal builder As IndentableStringBuilder)
            For Each node In nodes
                WriteNodeToBuilder(node, builder)
            Next
        End Sub

        Private Shared Sub WriteNodeToBuilder(ByVal node As CompilationNode, ByVal builder As IndentableStringBuilder)

            ' Prefers the source port, then the target port, and falls back to an empty string. A
            ' node with neither port therefore prints its block name followed by a bare dot.
            Dim portName As String =
                If(node.FromPort IsNot Nothing,
                   node.FromPort.Name,
                   If(node.ToPort IsNot Nothing,
                      node.ToPort.Name,
                      String.Empty
                   )
                )


            builder.AppendLineFormat("{0}.{1}", node.Block.Name, portName)

            builder.IncreaseIndentLevel()

            ' The Finally restores the level even if a child throws, so the following siblings
            ' keep the correct indentation.
            Try
                WriteNodesToBuilder(node.Nodes, builder)
            Finally
                builder.DecreaseIndentLevel()
            End Try

        End Sub


        Public Shared Function TraceNodeToString(node As CompilationNode) As String

            Dim builder As New IndentableStringBuilder()
            WriteNodeToBuilder(node, builder)
            Return builder.ToString()

        End Function

        Public Shared Function TraceNodesToString(nodes As IEnumerable(Of CompilationNode)) As String

            Dim builder As New IndentableStringBuilder()
            WriteNodesToBuilder(nodes, builder)
            Return builder.ToString()

        End Function

    End Class
End Namespace
