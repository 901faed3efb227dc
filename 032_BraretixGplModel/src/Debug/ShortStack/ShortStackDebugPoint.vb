' Pairs a debug point with the ShortStack instruction behind it. The debugger keys its table of
' points by that instruction's Address, so a value arriving for an address is routed back to this
' block output.
Imports Braretix.Gpl.Model.Compilation.ShortStack
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Debug.ShortStack
    Public Class ShortStackDebugPoint
        Inherits DebugPoint
        Private m_DebugInstruction As ShortStackInstruction

        Friend ReadOnly Property DebugInstruction As ShortStackInstruction
            Get
                Return m_DebugInstruction
            End Get
        End Property

        Public Sub New(ByVal block As Block, ByVal output As IOutputPort, ByVal debugInstruction As ShortStackInstruction)
            MyBase.New(block, output)
            m_DebugInstruction = debugInstruction
        End Sub

        ''' <summary>
        ''' Virtual debug points are built through this overload with Nothing as the instruction and
        ''' True as static, so DebugInstruction can be Nothing.
        ''' </summary>
        Public Sub New(ByVal block As Block, ByVal output As IOutputPort, ByVal debugInstruction As ShortStackInstruction, ByVal [static] As Boolean)
            MyBase.New(block, output, [static])
            m_DebugInstruction = debugInstruction
        End Sub
    End Class
End Namespace
