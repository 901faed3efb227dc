' Exception raised for a failed resolve that keeps the expression involved, read-only, next to the
' usual message and inner-exception constructors.
Namespace Expressions
    Public Class ExpressionResolveException
        Inherits Exception

        Private m_Expression As IExpression

        Public ReadOnly Property Expression As IExpression
            Get
                Return m_Expression
            End Get
        End Property


        ''' <summary>
        ''' No message is passed on, so the base Exception's default message applies; the expression
        ''' is stored as given, even if Nothing.
        ''' </summary>
        Public Sub New(expression As IExpression)
            m_Expression = expression
        End Sub

        Public Sub New(expression As IExpression, message As String)
            MyBase.New(message)
            m_Expression = expression
        End Sub

        Public Sub New(expression As IExpression, message As String, innerException As Exception)
            MyBase.New(message, innerException)
            m_Expression = expression
        End Sub

    End Class
End Namespace
