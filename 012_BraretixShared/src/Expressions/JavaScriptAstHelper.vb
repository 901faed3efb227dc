' Lists the direct child nodes of a Jint JavaScript syntax tree node, so that a caller can walk a
' parsed script one level at a time. The single shared iterator switches on the node's Type and
' casts the node to the matching Jint AST class with As(Of T). It then yields that class's child
' slots in the order they appear in source text. A single-node slot is yielded only when it is not
' Nothing, and a list slot is flattened so each element comes out on its own. No state is kept
' between calls, so a full traversal comes from the caller applying GetChildren again to each
' yielded node.
Imports Jint.Parser.Ast

Namespace Expressions
''' <summary>
''' Has no fields or instance state; its one member is Shared, so it is used without creating an
''' instance.
''' </summary>
Public Class JavaScriptAstHelper
    ''' <summary>
    ''' Extract child node into specific IEnumerable (ex Program Node into Body (of SyntaxNode))
    ''' </summary>
    Public Shared Iterator Function GetChildren(node As SyntaxNode) As IEnumerable(Of SyntaxNode)
        ' As an Iterator function, this body does not run until the caller starts enumerating, and
        ' each new enumeration starts again from here. A Nothing node therefore throws only when
        ' Type is read on the first MoveNext, not at the call. VB Select Case does not fall
        ' through, so node types with no Case, and the empty Cases below, give a sequence with no
        ' items.
        Select Case Node.Type
            Case SyntaxNodes.ArrayExpression
                ' Elements are yielded one by one in written order, so [x, y] gives x and then y.
                Dim arrayExpression = Node.As(Of ArrayExpression)
                If arrayExpression.Elements IsNot Nothing Then
                    For Each s In arrayExpression.Elements
                        Yield s
                    Next
                End If
            Case SyntaxNodes.AssignmentExpression
                ' Left comes before Right, so a = b + c yields the identifier a and then the
                ' BinaryExpression b + c, whose own children b and c come from the next Case when
                ' the caller recurses.
                Dim assignmentExpression = Node.As(Of AssignmentExpression)
                If assignmentExpression.Left IsNot Nothing Then
                    Yield assignmentExpression.Left

                End If
                If assignmentExpression.Right IsNot Nothing Then
                    Yield assignmentExpression.Right

                End If

            Case SyntaxNodes.BinaryExpression
                Dim binaryExpression = Node.As(Of BinaryExpression)
                If binaryExpression.Left IsNot Nothing Then
                    Yield binaryExpression.Left

                End If
                If binaryExpression.Right IsNot Nothing Then
                    Yield binaryExpression.Right

                End If
            Case SyntaxNodes.BlockStatement
                ' Statements inside braces are yielded individually rather than as a list, so an
                ' empty block {} gives an empty sequence.
                Dim blockStatement = Node.As(Of BlockStatement)
                If blockStatement.Body IsNot Nothing Then
                    For Each s In blockStatement.Body
                        Yield s
                    Next
                End If
            Case SyntaxNodes.CallExpression
                ' The callee comes before the arguments, so f(1, 2) yields three nodes: f, 1 and
                ' 2.
                Dim callExpression = Node.As(Of CallExpression)
                If callExpression.Callee IsNot Nothing Then
                    Yield callExpression.Callee

                End If
                If callExpression.Arguments IsNot Nothing Then
                    For Each s In callExpression.Arguments
                        Yield s
                    Next
                End If
            Case SyntaxNodes.CatchClause
                ' The handler body is yielded as one block node; its statements are reached only
                ' by recursing into that BlockStatement.
                Dim catchClause = Node.As(Of CatchClause)
                If catchClause.Param IsNot Nothing Then
                    Yield catchClause.Param

                End If
                If catchClause.Body IsNot Nothing Then
                    Yield catchClause.Body

                End If
            Case SyntaxNodes.ConditionalExpression
                ' Source order, so c ? t : f yields c, t, f.
                Dim conditionalExpression = Node.As(Of ConditionalExpression)
                If conditionalExpression.Test IsNot Nothing Then
                    Yield conditionalExpression.Test

                End If
                If conditionalExpression.Consequent IsNot Nothing Then
                    Yield conditionalExpression.Consequent

                End If
                If conditionalExpression.Alternate IsNot Nothing Then
                    Yield conditionalExpression.Alternate

                End If
            ' Break and Continue have empty Cases, so they yield nothing here even when written
            ' with a label.
            Case SyntaxNodes.BreakStatement
            Case SyntaxNodes.ContinueStatement
            Case SyntaxNodes.DoWhileStatement
                ' Body is yielded before Test because a do-while writes its body first, the
                ' reverse of the WhileStatement Case.
                Dim doWhileStatement = Node.As(Of DoWhileStatement)
                If doWhileStatement.Body IsNot Nothing Then
                    Yield doWhileStatement.Body

                End If
                If doWhileStatement.Test IsNot Nothing Then
                    Yield doWhileStatement.Test

                End If
            Case SyntaxNodes.EmptyStatement
            Case SyntaxNodes.ExpressionStatement
                Dim expressionStatement = Node.As(Of ExpressionStatement)
                If expressionStatement.Expression IsNot Nothing Then
                    Yield expressionStatement.Expression

                End If
            Case SyntaxNodes.ForInStatement
                ' For for (k in o) body, the order is the left-hand target k, then o, then body.
                Dim forInStatement = Node.As(Of ForInStatement)
                If forInStatement.Left IsNot Nothing Then
                    Yield forInStatement.Left

                End If
                If forInStatement.Right IsNot Nothing Then
                    Yield forInStatement.Right

                End If
                If forInStatement.Body IsNot Nothing Then
                    Yield forInStatement.Body

                End If
            Case SyntaxNodes.ForStatement
                ' Every header slot is optional and missing ones are skipped: for (;;) x(); yields
                ' only the body, while for (i = 0; i < n; i++) s yields four nodes.
                Dim forStatement = Node.As(Of ForStatement)
                If forStatement.Init IsNot Nothing Then
                    Yield forStatement.Init

                End If
                If forStatement.Test IsNot Nothing Then
                    Yield forStatement.Test

                End If
                If forStatement.Update IsNot Nothing Then
                    Yield forStatement.Update

                End If
                If forStatement.Body IsNot Nothing Then
                    Yield forStatement.Body

                End If
            Case SyntaxNodes.FunctionDeclaration
                ' The name, then each parameter separately, then the body, so function f(a, b) {}
                ' yields f, a, b and the block.
                Dim functionDeclaration = Node.As(Of FunctionDeclaration)
                If functionDeclaration.Id IsNot Nothing Then
                    Yield functionDeclaration.Id

                End If
                If functionDeclaration.Parameters IsNot Nothing Then
                    For Each s In functionDeclaration.Parameters
                        Yield s
                    Next
                End If
                If functionDeclaration.Body IsNot Nothing Then
                    Yield functionDeclaration.Body

                End If
            Case SyntaxNodes.FunctionExpression
                Dim functionExpression = Node.As(Of FunctionExpression)
                ' An anonymous function expression has no Id, so function (a) {} yields only a and
                ' the body.
                If functionExpression.Id IsNot Nothing Then
                    Yield functionExpression.Id

                End If
                If functionExpression.Parameters IsNot Nothing Then
                    For Each s In functionExpression.Parameters
                        Yield s
                    Next
                End If
                If functionExpression.Body IsNot Nothing Then
                    Yield functionExpression.Body

                End If
            ' Identifier, Literal, Property and ThisExpression have empty Cases here and yield no
            ' children.
            Case SyntaxNodes.Identifier
            Case SyntaxNodes.IfStatement
                ' An if without else has Alternate Nothing and yields two nodes; with else if, the
                ' alternate is itself a nested IfStatement.
                Dim ifStatement = Node.As(Of IfStatement)
                If ifStatement.Test IsNot Nothing Then
                    Yield ifStatement.Test

                End If
                If ifStatement.Consequent IsNot Nothing Then
                    Yield ifStatement.Consequent

                End If
                If ifStatement.Alternate IsNot Nothing Then
                    Yield ifStatement.Alternate

                End If
            Case SyntaxNodes.Literal
            Case SyntaxNodes.LabeledStatement
                ' The label identifier comes before the labelled statement, so outer: while (t) s
                ' yields outer and then the loop.
                Dim labelledStatement = Node.As(Of LabelledStatement)
                If labelledStatement.Label IsNot Nothing Then
                    Yield labelledStatement.Label

                End If
                If labelledStatement.Body IsNot Nothing Then
                    Yield labelledStatement.Body

                End If
            Case SyntaxNodes.LogicalExpression
                Dim logicalExpression = Node.As(Of LogicalExpression)
                If logicalExpression.Left IsNot Nothing Then
                    Yield logicalExpression.Left

                End If
                If logicalExpression.Right IsNot Nothing Then
                    Yield logicalExpression.Right

                End If
            Case SyntaxNodes.MemberExpression
                ' Property is yielded whether the access is a.b or a[b], so in a.b the name b
                ' comes out as an Identifier child.
                Dim memberExpression = Node.As(Of MemberExpression)
                If memberExpression.Object IsNot Nothing Then
                    Yield memberExpression.Object

                End If
                If memberExpression.Property IsNot Nothing Then
                    Yield memberExpression.Property

                End If
            Case SyntaxNodes.NewExpression
                ' Mirrors CallExpression: new C(x) yields C and then x.
                Dim newExperession = Node.As(Of NewExpression)
                If newExperession.Callee IsNot Nothing Then
                    Yield newExperession.Callee

                End If
                If newExperession.Arguments IsNot Nothing Then
                    For Each s In newExperession.Arguments
                        Yield s
                    Next
                End If
            Case SyntaxNodes.ObjectExpression
                ' Each entry is yielded as a Property node; because the Property Case yields
                ' nothing, recursing stops at the entries and does not reach their keys or values.
                Dim objectExpression = Node.As(Of ObjectExpression)
                If objectExpression.Properties IsNot Nothing Then
                    For Each s In objectExpression.Properties
                        Yield s
                    Next
                End If
            Case SyntaxNodes.Program
                ' The root of a parsed script yields each top-level statement in order.
                Dim program = Node.As(Of Program)
                If program.Body IsNot Nothing Then
                    For Each s In program.Body
                        Yield s
                    Next
                End If
            Case SyntaxNodes.Property
            Case SyntaxNodes.ReturnStatement
                Dim returnStatement = Node.As(Of ReturnStatement)
                If returnStatement.Argument IsNot Nothing Then
                    Yield returnStatement.Argument

                End If
            Case SyntaxNodes.SequenceExpression
                ' For a, b, c each comma-separated expression is yielded separately, left to
                ' right.
                Dim sr = Node.As(Of SequenceExpression)
                If sr.Expressions IsNot Nothing Then
                    For Each s In sr.Expressions
                        Yield s
                    Next
                End If
            Case SyntaxNodes.SwitchCase
                ' A default: clause has no Test, so only its statements come out, each one
                ' individually rather than as a block.
                Dim switchCase = Node.As(Of SwitchCase)
                If switchCase.Test IsNot Nothing Then
                    Yield switchCase.Test

                End If
                If switchCase.Consequent Is Nothing Then
                Else
                    For Each s In switchCase.Consequent
                        Yield s
                    Next
                End If
            Case SyntaxNodes.SwitchStatement
                ' switch (x) { case 1: s; default: t; } yields x and then two SwitchCase nodes.
                Dim switchStatement = Node.As(Of SwitchStatement)
                If switchStatement.Discriminant IsNot Nothing Then
                    Yield switchStatement.Discriminant

                End If
                If switchStatement.Cases IsNot Nothing Then
                    For Each s In switchStatement.Cases
                        Yield s
                    Next
                End If
            Case SyntaxNodes.ThisExpression
            Case SyntaxNodes.ThrowStatement
                Dim throwStatement = Node.As(Of ThrowStatement)
                If throwStatement.Argument IsNot Nothing Then
                    Yield throwStatement.Argument

                End If
            Case SyntaxNodes.TryStatement
                ' Block, then every catch handler, then the finally block, so try {} finally {}
                ' yields two nodes.
                Dim tryStatement = Node.As(Of TryStatement)
                If tryStatement.Block IsNot Nothing Then
                    Yield tryStatement.Block

                End If
                If tryStatement.Handlers IsNot Nothing Then
                    For Each s In tryStatement.Handlers
                        Yield s
                    Next
                End If
                If tryStatement.Finalizer IsNot Nothing Then
                    Yield tryStatement.Finalizer

                End If
            Case SyntaxNodes.UnaryExpression
                ' A single operand, so !x yields just x.
                Dim unaryExpression = Node.As(Of UnaryExpression)
                If unaryExpression.Argument IsNot Nothing Then
                    Yield unaryExpression.Argument

                End If
            Case SyntaxNodes.UpdateExpression
                Dim updateExpression = Node.As(Of UpdateExpression)
                If updateExpression.Argument IsNot Nothing Then
                    Yield updateExpression.Argument

                End If
            Case SyntaxNodes.VariableDeclaration
                ' var a = 1, b; yields two VariableDeclarator nodes, one per comma-separated name.
                Dim variableDeclaration = Node.As(Of VariableDeclaration)
                If variableDeclaration.Declarations IsNot Nothing Then
                    For Each s In variableDeclaration.Declarations
                        Yield s
                    Next
                End If
            Case SyntaxNodes.VariableDeclarator
                ' The name, then the initializer: in var a = 1, b the declarator b has no Init and
                ' yields only its identifier.
                Dim variableDeclarator = Node.As(Of VariableDeclarator)
                If variableDeclarator.Id IsNot Nothing Then
                    Yield variableDeclarator.Id

                End If
                If variableDeclarator.Init IsNot Nothing Then
                    Yield variableDeclarator.Init

                End If
            Case SyntaxNodes.WhileStatement
                ' The condition comes before the body.
                Dim whileStatement = Node.As(Of WhileStatement)
                If whileStatement.Test IsNot Nothing Then
                    Yield whileStatement.Test

                End If
                If whileStatement.Body IsNot Nothing Then
                    Yield whileStatement.Body

                End If
            Case SyntaxNodes.WithStatement
                ' with (o) s yields o, then s.
                Dim withStatement = Node.As(Of WithStatement)
                If withStatement.Object IsNot Nothing Then
                    Yield withStatement.Object

                End If
                If withStatement.Body IsNot Nothing Then
                    Yield withStatement.Body

                End If
        End Select
    End Function

End Class
End Namespace
