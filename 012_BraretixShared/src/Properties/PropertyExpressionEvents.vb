' Defines the event arguments raised around expression properties. PropertyExpressionEventArgs
' carries the property, and the handler-changed, expression-changed and resolve-exception classes
' derive from it to add old and new values or the exception. The parsed and parse-exception
' classes hold their own property field and do not derive from that base. Every value is set once
' by a constructor and only read afterwards.
Imports Braretix.Shared.Expressions

Namespace Properties
    ''' <summary>
    ''' Common base, so a listener can read the source property from any derived argument without
    ''' knowing its exact type.
    ''' </summary>
    Public Class PropertyExpressionEventArgs
        Inherits EventArgs

#Region "Public Properties"
        Public ReadOnly Property [Property]() As IExpressionProperty
            Get
                Return m_Property
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_Property As IExpressionProperty
#End Region

#Region "Constructors"
        ''' <summary>Construct a new PropertyExpressionEventArgs object</summary>
        ''' <param name="prop">The expression property</param>
        Public Sub New(prop As IExpressionProperty)
            m_Property = prop
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Built by ExpressionFormulaProperty after a handler change and its resolution attempt; either
    ''' handler may be Nothing, as when a handler is first assigned or removed.
    ''' </summary>
    Public Class PropertyExpressionHandlerChangedEventArgs
        Inherits PropertyExpressionEventArgs

#Region "Public Properties"
        Public ReadOnly Property OldHandler() As IExpressionPropertyHandler
            Get
                Return m_OldHandler
            End Get
        End Property

        Public ReadOnly Property NewHandler() As IExpressionPropertyHandler
            Get
                Return m_NewHandler
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_OldHandler As IExpressionPropertyHandler
        Private m_NewHandler As IExpressionPropertyHandler
#End Region

#Region "Constructors"
        ''' <summary>Construct a new PropertyExpressionHandlerChangedEventArgs object</summary>
        ''' <param name="prop">The expression property</param>
        ''' <param name="oldHandler">The previous used handler</param>
        ''' <param name="newHandler">The newly used handler</param>
        Public Sub New(prop As IExpressionProperty, oldHandler As IExpressionPropertyHandler, newHandler As IExpressionPropertyHandler)
            MyBase.New(prop)
            m_OldHandler = oldHandler
            m_NewHandler = newHandler
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Derives from EventArgs directly, not from PropertyExpressionEventArgs, so code written
    ''' against that base cannot take it.
    ''' </summary>
    Public Class PropertyExpressionParsedEventArgs
        Inherits EventArgs

#Region "Public Properties"
        Public ReadOnly Property [Property]() As IExpressionProperty
            Get
                Return m_Property
            End Get
        End Property

        Public ReadOnly Property Ast() As IAst
            Get
                Return m_Ast
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_Property As IExpressionProperty
        Private m_Ast As IAst
#End Region

#Region "Constructors"
        ''' <summary>Construct a new PropertyExpressionParsedEventArgs object</summary>
        ''' <param name="prop">The expression property</param>
        ''' <param name="ast">The parsed AST Object</param>
        Public Sub New(prop As IExpressionProperty, ast As IAst)
            m_Property = prop
            m_Ast = ast
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Raised after the new expression has been resolved; NewExpression is Nothing when an outside
    ''' value write cleared the formula, and OldExpression is Nothing on a first assignment.
    ''' </summary>
    Public Class PropertyExpressionChangedEventArgs
        Inherits PropertyExpressionEventArgs

#Region "Public Properties"
        Public ReadOnly Property OldExpression() As IExpression
            Get
                Return m_OldExpression
            End Get
        End Property

        Public ReadOnly Property NewExpression() As IExpression
            Get
                Return m_NewExpression
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_OldExpression As IExpression
        Private m_NewExpression As IExpression
#End Region

#Region "Constructors"
        ''' <summary>Construct a new PropertyExpressionChangedEventArgs object</summary>
        ''' <param name="prop">The expression property</param>
        ''' <param name="oldExpression">The previous used expression object</param>
        ''' <param name="newExpression">The newly used expression object</param>
        Public Sub New(prop As IExpressionProperty, oldExpression As IExpression, newExpression As IExpression)
            MyBase.New(prop)
            m_OldExpression = oldExpression
            m_NewExpression = newExpression
        End Sub
#End Region
    End Class

    ''' <summary>The Event Arg Object When an Expression Parse Exception is Raised</summary>
    Public Class PropertyExpressionParseExceptionEventArgs

#Region "Public Properties"
        ''' <summary>
        ''' This class inherits only from Object, so it is not an EventArgs and shares no base with
        ''' the other classes here.
        ''' </summary>
        Public ReadOnly Property [Property]() As IExpressionProperty
            Get
                Return m_Property
            End Get
        End Property

        Public ReadOnly Property Exception() As Exception
            Get
                Return m_Exception
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_Property As IExpressionProperty
        Private m_Exception As Exception
#End Region

#Region "Constructors"
        ''' <summary>Construct a new PropertyExpressionParseExceptionEventArgs object</summary>
        ''' <param name="prop">The expression property</param>
        ''' <param name="exception">The parse exception</param>
        Public Sub New(prop As IExpressionProperty, exception As Exception)
            m_Property = prop
            m_Exception = exception
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' For failures other than parse and resolve exceptions, Exception holds the original error,
    ''' not the ExpressionResolveException that the property stores and rethrows.
    ''' </summary>
    Public Class PropertyExpressionResolveExceptionEventArgs
        Inherits PropertyExpressionEventArgs

#Region "Public Properties"
        Public ReadOnly Property Exception() As Exception
            Get
                Return m_Exception
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_Exception As Exception
#End Region

#Region "Constructors"
        ''' <summary>Construct a new PropertyExpressionResolveEventArgs object</summary>
        ''' <param name="prop">The expression property</param>
        ''' <param name="exception">The resolve exception</param>
        Public Sub New(prop As IExpressionProperty, exception As Exception)
            MyBase.New(prop)
            m_Exception = exception
        End Sub
#End Region
    End Class
End Namespace
