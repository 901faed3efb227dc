Namespace Expressions
    ''' <summary>
    ''' An expression text that a parser turns into an AST and a resolver evaluates.
    ''' </summary>
    Public Interface IExpression

        ReadOnly Property Text As String

        Function Parse(ByVal parser As IExpressionParser) As IAst
        Function Resolve(ByVal resolver As IExpressionResolver) As Object
        Function Resolve(ByVal resolver As IExpressionResolver, ByVal params As ExpressionParameterCollection) As Object

    End Interface

    ''' <summary>
    ''' The parsed form of an expression; Root is the engine's own tree.
    ''' </summary>
    Public Interface IAst

        ReadOnly Property Root As Object

    End Interface

    ''' <summary>
    ''' An expression that keeps its parsed form.
    ''' </summary>
    Public Interface IAstRepresentable

        ReadOnly Property Ast As IAst

        Sub SetAst(ByVal ast As Object)

    End Interface

    Public Interface IExpressionParser

        Function Parse(ByVal expression As IExpression) As IAst

    End Interface

    Public Interface IExpressionResolver

        Function Resolve(ByVal expression As IExpression) As Object
        Function Resolve(ByVal expression As IExpression, ByVal params As ExpressionParameterCollection) As Object

    End Interface

    ''' <summary>
    ''' Pairs the parser and the resolver of one expression language.
    ''' </summary>
    Public Interface IExpressionEngine

        ReadOnly Property Parser As IExpressionParser
        ReadOnly Property Resolver As IExpressionResolver

    End Interface
End Namespace
