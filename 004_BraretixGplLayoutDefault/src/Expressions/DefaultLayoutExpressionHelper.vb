' Helpers for expressions that reach layout variables through the "Variables." script prefix. An
' expression's AST is either taken from the expression or parsed. The traversal methods walk that
' AST through JavaScriptAstHelper.GetChildren and spell member chains as dotted names, so they can
' collect the variables an expression reads or detect whether it assigns one. Renaming and
' reference checks work on the raw text with regular expressions rather than on the AST.
' BuildExpressionParameters supplies the Variables object and the alert function that scripts call
' at run time.
Imports System.Text.RegularExpressions

Imports Braretix.Gpl.Model
Imports Braretix.Shared.Expressions
Imports Braretix.Shared.Runtime

Imports Jint.Parser.Ast

Namespace Expressions
  Public Class DefaultLayoutExpressionHelper

#Region "Constants"

    Public Const VariablesScriptIdentifier As String = "Variables"
    Public Const VariablesScriptPrefix As String = VariablesScriptIdentifier & "."

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Prefers an AST the expression already holds and only parses as a fallback. Any parse
    ''' exception is swallowed, so callers must expect Nothing.
    ''' </summary>
    Public Shared Function GetExpressionAst(expression As IExpression, parser As IExpressionParser) As IAst
      Dim ast As IAst = Nothing
      Dim astExpression = TryCast(expression, IAstRepresentable)

      If astExpression IsNot Nothing Then

        ast = astExpression.Ast
      End If

      If ast Is Nothing Then

        Try

          ast = expression.Parse(parser)

        Catch ex As Exception

          ' DO nothing.
        End Try
      End If

      Return ast
    End Function

    Public Shared Sub TraverseAstNodeForVariableNames(node As SyntaxNode, foundNames As HashSet(Of String))
      ' Example: for Variables.a.b the full name is "Variables.a.b", so "a.b" is added and the
      ' children are not visited. Because of that, the inner Variables.a is not also added.
      If node.Type = SyntaxNodes.MemberExpression Then

        ' A chain that cannot be spelled out yields Nothing, and its children are then
        ' searched.
        Dim varName = TraverseAstNodeForFullMemberName(node.As(Of MemberExpression))

        If varName IsNot Nothing AndAlso varName.StartsWith(VariablesScriptPrefix) Then

          foundNames.Add(varName.Substring(VariablesScriptPrefix.Length, varName.Length - VariablesScriptPrefix.Length))
        Else

          For Each child In JavaScriptAstHelper.GetChildren(node)

            TraverseAstNodeForVariableNames(child, foundNames)
          Next child
        End If

      Else ' We check other nodes...

        For Each child In JavaScriptAstHelper.GetChildren(node)

          TraverseAstNodeForVariableNames(child, foundNames)
        Next child
      End If
    End Sub

    ''' <summary>
    ''' Builds the name recursively from the object side, so a.b.c is spelled as "a.b" and then
    ''' "a.b.c". The result is Nothing when the root is not an identifier, or when any property is
    ''' not an identifier, as with a computed x["y"].
    ''' </summary>
    Public Shared Function TraverseAstNodeForFullMemberName(node As MemberExpression) As String
      Dim contextName As String = Nothing
      Dim memberName As String = Nothing

      If node.[Object].Type = SyntaxNodes.Identifier Then

        contextName = node.[Object].As(Of Identifier).Name

      ElseIf node.[Object].Type = SyntaxNodes.MemberExpression Then

        contextName = TraverseAstNodeForFullMemberName(CType(node.[Object], MemberExpression))

      Else

        Return Nothing
      End If

      If node.Property.Type = SyntaxNodes.Identifier Then

        memberName = node.Property.As(Of Identifier).Name
      End If

      If contextName IsNot Nothing AndAlso memberName IsNot Nothing Then

        Return String.Format("{0}.{1}", contextName, memberName)
      End If

      Return Nothing
    End Function

    ''' <summary>
    ''' Searches depth first and stops at the first assignment whose left side spells a name under
    ''' the Variables prefix.
    ''' </summary>
    Public Shared Function TraverseAstNodeForVariableAssignmentExpression(node As SyntaxNode) As Boolean
      If node.Type = SyntaxNodes.AssignmentExpression Then
        Dim assignement = node.As(Of AssignmentExpression)

        If assignement.Left.Type = SyntaxNodes.MemberExpression Then
          Dim varName = TraverseAstNodeForFullMemberName(assignement.Left.As(Of MemberExpression))

          If varName IsNot Nothing AndAlso varName.StartsWith(VariablesScriptPrefix) Then
            Return True
          End If
        End If
      End If

      ' If nothing was found, still have to check children first.
      For Each child In JavaScriptAstHelper.GetChildren(node)

        If TraverseAstNodeForVariableAssignmentExpression(child) Then

          Return True
        End If
      Next child

      Return False
    End Function

    Public Shared Function RenameExpressionVariable(expression As IExpression, oldVariableFullName As String, newVariableFullName As String) As IExpression
      Dim oldVarName As String = DefaultLayoutExpressionHelper.VariablesScriptPrefix & oldVariableFullName
      Dim newVarName As String = DefaultLayoutExpressionHelper.VariablesScriptPrefix & newVariableFullName
      ' The lookarounds stop a match inside a longer identifier: renaming "a" leaves Variables.ab
      ' and myVariables.a alone. Since "." is outside the class, Variables.a inside Variables.a.b
      ' is still rewritten.
      Dim pattern As String = String.Format("(?<!{0})", "[_$a-zA-Z0-9]") + Regex.Escape(oldVarName) + String.Format("(?!{0})", "[_$a-zA-Z0-9]")

      ' Each "$" is doubled because Regex.Replace treats "$" in a replacement string as the start
      ' of a substitution.
      Return New Braretix.Shared.Expressions.Expression(Regex.Replace(expression.Text, pattern, newVarName.Replace("$", "$$")))
    End Function

    Public Shared Function IsExpressionReferringVariableName(expression As IExpression, variableFullName As String) As Boolean
      ' Unlike the rename, no prefix is added here, so the caller passes the name exactly as it
      ' appears in the text.
      Dim pattern As String = String.Format("(?<!{0})", "[_$a-zA-Z0-9]") + Regex.Escape(variableFullName) + String.Format("(?!{0})", "[_$a-zA-Z0-9]")
      Dim match = Regex.Match(expression.Text, pattern)

      Return match.Success
    End Function

    Public Shared Function BuildExpressionParameters(project As Project) As ExpressionParameterCollection
      Dim parameters As New ExpressionParameterCollection()
      ' Exposes the project's variable manager under the same identifier that the traversal and
      ' rename methods expect as a prefix.
      parameters.Add(DefaultLayoutExpressionHelper.VariablesScriptIdentifier, New DefaultLayoutVariableContainerExpressionProxy(project.VariableManager))
      ' alert(msg) shows msg in an OK-only message box whose title is the application name.
      parameters.Add("alert", CType(Sub(msg) MessageBox.Show(CStr(msg), ApplicationInformation.ApplicationName, MessageBoxButtons.OK), Object))

      Return parameters
    End Function

#End Region

  End Class
End Namespace
