' Exception raised when a program change fails, carrying only a message and an optional inner
' exception.
Imports System.Runtime.Serialization

Namespace Platforms.ShortStack
    <Serializable()> Public Class ProgramChangeFailedException
        Inherits Exception
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Lets the exception be rebuilt from serialized data, matching its Serializable attribute.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class
End Namespace
