' Wraps a Jint-parsed JavaScript Program so it can be passed around as an IAst.
Imports Braretix.Shared.Expressions
Imports Jint.Parser.Ast

Namespace Expressions
    ''' <summary>
    ''' AST for a JavaScript
    ''' </summary>
    Public Class JavaScriptAst
        Implements IAst

        ''' <summary>
        ''' Root of the parsed code
        ''' </summary>
        Private m_Root As Program

        ''' <summary>
        ''' Explicit implementation, so IAst callers get the root as Object, while the public Root
        ''' returns the same reference typed as Program.
        ''' </summary>
        Private ReadOnly Property IAst_Root As Object Implements IAst.Root
            Get
                Return Root
            End Get
        End Property

        Public ReadOnly Property Root As Jint.Parser.Ast.Program
            Get
                Return m_Root
            End Get
        End Property

        ''' <summary>
        ''' The given Program is the only state this class holds.
        ''' </summary>
        Public Sub New(root As Jint.Parser.Ast.Program)
            Me.m_Root = root
        End Sub

    End Class

End Namespace
