' Holds an expression's source text and, separately, an abstract syntax tree that is attached
' through SetAst. Parse and Resolve pass the expression itself to the parser or resolver they are
' given and return that object's result. Parse does not store the tree it returns, so Ast stays
' Nothing until SetAst is called.
Namespace Expressions
    Public Class Expression
        Implements IExpression, IAstRepresentable


#Region " IExpression "

        Private m_Ast As IAst
        Private m_Text As String


        Public ReadOnly Property Ast As IAst Implements IAstRepresentable.Ast
            Get
                Return m_Ast
            End Get
        End Property

        Public ReadOnly Property Text As String Implements IExpression.Text
            Get
                Return m_Text
            End Get
        End Property

#End Region


#Region " Constructor "

        Public Sub New(text As String)
            m_Text = text
        End Sub

#End Region


#Region " Methods "

        ''' <summary>
        ''' Takes Object to fit IAstRepresentable; DirectCast throws InvalidCastException for a
        ''' value that is not an IAst, while Nothing clears the tree.
        ''' </summary>
        Public Sub SetAst(ast As Object) _
               Implements IAstRepresentable.SetAst

            m_Ast = DirectCast(ast, IAst)
        End Sub

        Public Function Parse(parser As IExpressionParser) As IAst _
               Implements IExpression.Parse

            Return parser.Parse(Me)
        End Function

        Public Function Resolve(resolver As IExpressionResolver) As Object _
               Implements IExpression.Resolve

            Return resolver.Resolve(Me)
        End Function

        Public Function Resolve(resolver As IExpressionResolver,
                                params As ExpressionParameterCollection) As Object _
               Implements IExpression.Resolve

            Return resolver.Resolve(Me, params)
        End Function

#End Region

    End Class
End Namespace
