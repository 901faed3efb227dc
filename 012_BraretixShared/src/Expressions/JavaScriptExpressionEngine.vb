' Parses and evaluates JavaScript expression text with Jint, and the class serves as its own
' parser and its own resolver. Each Resolve call builds a new Jint engine. Construction grants CLR
' interop to every assembly listed in Options, and each parameter becomes a global. Resolve runs a
' pre-parsed Program when the expression carries one, and otherwise parses the text, then returns
' the script's completion value as a CLR object. Parse failures surface as
' ExpressionParseException, even when they happen inside Resolve, and other failures are wrapped
' in ExpressionResolveException.
Imports System.Reflection
Imports Jint
Imports Jint.Parser
Imports Jint.Parser.Ast
Imports Jint.Native.Json

Namespace Expressions
Public Class JavaScriptExpressionEngine
    Implements IExpressionEngine
    Implements IExpressionParser
    Implements IExpressionResolver

#Region "Private members"
    ''' <summary>
    ''' Shared by all calls and read each time an engine is built, so assemblies added later apply
    ''' to the next Resolve.
    ''' </summary>
    Private m_Options As New JavaScriptExpressionEngineOptions
#End Region

#Region "Public properties"
    Public ReadOnly Property Parser As IExpressionParser Implements IExpressionEngine.Parser
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Resolver As IExpressionResolver Implements IExpressionEngine.Resolver
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Options As JavaScriptExpressionEngineOptions
        Get
            Return m_Options
        End Get
    End Property
#End Region

#Region "Private methods"
    ''' <summary>
    ''' A new engine per call keeps globals set for one resolution from being visible in another.
    ''' </summary>
    Private Function CreateJintEngine() As Engine
        Return New Engine(AddressOf JintConfigurationCallback)
    End Function

    ''' <summary>
    ''' Jint runs this during engine construction, so it sees the assembly list as it is at that
    ''' moment.
    ''' </summary>
    Private Sub JintConfigurationCallback(config As Options)
        For Each asm As Assembly In Me.Options.AccessibleAssemblies
            config.AllowClr(asm)
        Next
    End Sub

    ''' <summary>
    ''' Every failure here, including a Nothing expression or syntax errors, comes out as an
    ''' ExpressionParseException with the original as inner exception.
    ''' </summary>
    Protected Overridable Function Parse(expression As IExpression) As IAst
        Try
            If expression Is Nothing Then Throw New ArgumentNullException("expression")

            Dim prog As Program = New JavaScriptParser().Parse(expression.Text)
            ' Errors recorded on the Program rather than thrown are gathered into one exception so
            ' they reach the catch below.
            If prog.Errors IsNot Nothing AndAlso prog.Errors.Count <> 0 Then Throw New AggregateException(prog.Errors)
            Return New JavaScriptAst(prog)
        Catch ex As Exception
            Throw New ExpressionParseException(expression, ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Interface calls go through the overridable method so a subclass's Parse is used.
    ''' </summary>
    Private Function IExpressionParser_Parse(expression As IExpression) As IAst Implements IExpressionParser.Parse
        Return Me.Parse(expression)
    End Function

    Protected Overridable Function Resolve(expression As IExpression) As Object
        Return Me.Resolve(expression, Nothing)
    End Function

    Private Function IExpressionResolver_Resolve(expression As IExpression) As Object Implements IExpressionResolver.Resolve
        Return Me.Resolve(expression)
    End Function

    ''' <summary>
    ''' params may be Nothing, which means no globals are injected; each entry's key becomes a
    ''' script variable name bound to its value.
    ''' </summary>
    Protected Overridable Function Resolve(expression As IExpression, params As ExpressionParameterCollection) As Object
        Try
            If expression Is Nothing Then Throw New ArgumentNullException("expression")

            Dim engine As Engine = Me.CreateJintEngine
            If params IsNot Nothing Then
                For Each param In params
                    engine.SetValue(param.Key, param.Value)
                Next
            End If

            Dim prog As Program = Nothing
            ' Reuses the cached tree only when its root is a Jint Program, which skips parsing;
            ' any other root falls back to parsing the text.
            If TypeOf expression Is IAstRepresentable AndAlso DirectCast(expression, IAstRepresentable).Ast IsNot Nothing AndAlso TypeOf DirectCast(expression, IAstRepresentable).Ast.Root Is Program Then
                prog = DirectCast(DirectCast(expression, IAstRepresentable).Ast.Root, Program)
            End If
            If prog Is Nothing Then
                ' Calls the overridable Parse, whose ExpressionParseException passes through the
                ' first catch unchanged.
                prog = DirectCast(Me.Parse(expression).Root, Program)
            End If

            engine.Execute(prog)
            ' The completion value is that of the last evaluated statement, so "a + 1" with
            ' parameter a = 2 returns the JavaScript number 3.
            Return engine.GetCompletionValue.ToObject
        Catch ex As ExpressionParseException
            Throw
        Catch ex As System.Reflection.TargetInvocationException
            Throw New ExpressionResolveException(expression, If(ex.InnerException Is Nothing, ex.Message, ex.InnerException.Message), ex)
        Catch ex As Exception
            Throw New ExpressionResolveException(expression, ex.Message, ex)
        End Try
    End Function

    Private Function IExpressionResolver_Resolve(expression As IExpression, params As ExpressionParameterCollection) As Object Implements IExpressionResolver.Resolve
        Return Me.Resolve(expression, params)
    End Function
#End Region
End Class
End Namespace
