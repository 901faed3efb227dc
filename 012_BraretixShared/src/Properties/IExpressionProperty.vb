' Declares contracts for properties whose values come from expressions. Each expression property
' holds an IExpression and the handler that parses and resolves it through an engine and parameter
' set. Formula properties keep a Value and a resolution status and report resolve failures by
' event. Function properties run their expression when asked. The container interfaces expose
' groups of these properties and carry Notify methods for raising their events.
Imports Braretix.Shared.Expressions

Namespace Properties
    ''' <summary>
    ''' A property whose value comes from an expression, handled by an <see cref="IExpressionPropertyHandler"/>.
    ''' </summary>
    Public Interface IExpressionProperty

        Property Expression As IExpression
        Property ExpressionHandler As IExpressionPropertyHandler
        ReadOnly Property ExpressionException As Exception
        ReadOnly Property IsExpressionInError As Boolean

        Event ExpressionChanged(ByVal sender As Object, ByVal e As PropertyExpressionChangedEventArgs)
        Event ExpressionHandlerChanged(ByVal sender As Object, ByVal e As PropertyExpressionHandlerChangedEventArgs)

    End Interface

    ''' <summary>
    ''' An expression property holding the value its formula resolves to.
    ''' </summary>
    Public Interface IExpressionFormulaProperty
        Inherits IExpressionProperty

        ReadOnly Property Name As String
        Property Value As Object
        ReadOnly Property ExpressionResolutionStatus As PropertyExpressionResolutionStatus

        Event ExpressionResolveException(ByVal sender As Object, ByVal e As PropertyExpressionResolveExceptionEventArgs)

        Sub ResolveExpression()

    End Interface

    ''' <summary>
    ''' An expression property whose expression is run on demand.
    ''' </summary>
    Public Interface IExpressionFunctionProperty
        Inherits IExpressionProperty

        ReadOnly Property Name As String
        Function ExecuteExpression() As Object
        Function TryParseExpression() As Boolean

    End Interface

    ''' <summary>
    ''' Parses and resolves the expressions of the properties given to it.
    ''' </summary>
    Public Interface IExpressionPropertyHandler

        ReadOnly Property Identifier As String
        ReadOnly Property Engine As IExpressionEngine
        ReadOnly Property Parameters As ExpressionParameterCollection

        ''' <summary>
        ''' The handler takes the property rather than the expression, so it can read the property's
        ''' Expression and apply its own Parameters.
        ''' </summary>
        Function Parse(ByVal prop As IExpressionProperty) As IAst
        Function Resolve(ByVal prop As IExpressionProperty) As Object

    End Interface

    Public Interface IExpressionPropertyContainer

        ReadOnly Property ExpressionProperties As IEnumerable(Of IExpressionProperty)

        Event PropertyExpressionChanged(ByVal sender As Object, ByVal e As PropertyExpressionChangedEventArgs)
        Event PropertyExpressionHandlerChanged(ByVal sender As Object, ByVal e As PropertyExpressionHandlerChangedEventArgs)

        ''' <summary>
        ''' Each Notify method takes the same event-args type as the container event next to it.
        ''' </summary>
        Sub NotifyPropertyExpressionChanged(ByVal e As PropertyExpressionChangedEventArgs)
        Sub NotifyPropertyExpressionHandlerChanged(ByVal e As PropertyExpressionHandlerChangedEventArgs)

    End Interface

    Public Interface IExpressionFormulaPropertyContainer

        ReadOnly Property FormulaProperties As IEnumerable(Of IExpressionFormulaProperty)

        Event PropertyExpressionResolveException(ByVal sender As Object, ByVal e As PropertyExpressionResolveExceptionEventArgs)

        Sub NotifyPropertyExpressionResolveException(ByVal e As PropertyExpressionResolveExceptionEventArgs)

    End Interface

    Public Interface IExpressionFunctionPropertyContainer

        ReadOnly Property FunctionProperties As IEnumerable(Of IExpressionFunctionProperty)

    End Interface

    ''' <summary>
    ''' Unknown is 0, the default of the enum, so a status never set reads as Unknown.
    ''' </summary>
    Public Enum PropertyExpressionResolutionStatus
        Unknown = 0
        Unresolved = 1
        Resolved = 2
    End Enum
End Namespace
