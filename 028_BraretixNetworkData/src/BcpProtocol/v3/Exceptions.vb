' Declares the exceptions this protocol layer raises: a connection-lost type with a fixed default
' message, and a transaction base class grouping three specific failures (rejected, timed out and
' aborted). Every class is Serializable and offers the same four constructors, each forwarding to
' its parent type.
Imports System.Runtime.Serialization

Namespace BcpProtocol.v3
    ''' <summary>
    ''' Raised when the server stream ends or a read fails. The parameterless form carries a fixed
    ''' message.
    ''' </summary>
    <Serializable()> _
    Public Class BcpConnectionLostException
        Inherits Exception

        ''' <summary>
        ''' Unlike the transaction types below, whose parameterless constructors keep the default
        ''' Exception message, this one always supplies readable text.
        ''' </summary>
        Public Sub New()
            MyBase.New("The connection with the server has been lost.")
        End Sub

        ''' <summary>
        ''' This serialization constructor lets the exception be rebuilt from serialized data, as
        ''' Serializable exceptions require.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' The cause stays reachable through InnerException when this exception is thrown in its
        ''' place.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' Base type for transaction failures. Catching it handles rejected, timed-out and aborted
    ''' transactions together.
    ''' </summary>
    <Serializable()> _
    Public Class BcpTransactionException
        Inherits Exception

        ''' <summary>
        ''' Leaves the default Exception message in place.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The three derived types chain their serialization constructors through this one to
        ''' Exception, so removing it would break their deserialization.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' Because this derives from BcpTransactionException, a Catch for this type must come before
    ''' one for the base, or the base clause takes it first.
    ''' </summary>
    <Serializable()>
    Public Class BcpTransactionRejectedException
        Inherits BcpTransactionException

        ''' <summary>
        ''' Implicitly calls the base parameterless constructor, so Message is the default Exception
        ''' text.
        ''' </summary>
        Public Sub New()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' Stores no extra data, so only the type tells callers that the transaction timed out.
    ''' </summary>
    <Serializable()>
    Public Class BcpTransactionTimeOutException
        Inherits BcpTransactionException

        Public Sub New()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' Like its siblings, this type is told apart from the other failures only by its type.
    ''' </summary>
    <Serializable()>
    Public Class BcpTransactionAbortedException
        Inherits BcpTransactionException

        Public Sub New()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' Passes both values unchanged through BcpTransactionException to Exception.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class
End Namespace
