' Defines two exception types, each with the three usual constructors. GeneralQueryResolver throws
' InvalidQueryException for an empty or malformed query or an unknown scheme key, and throws
' ObjectNotFoundException when a scheme step resolves to Nothing.
Namespace Queries

    Public Class InvalidQueryException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

    Public Class ObjectNotFoundException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
