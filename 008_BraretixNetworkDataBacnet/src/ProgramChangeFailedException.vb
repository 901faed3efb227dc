''' <summary>
''' Exception type with the standard constructors for no message, a message, a message with an inner
''' exception, and deserialization.
''' </summary>
<Serializable()>
Public Class ProgramChangeFailedException
    Inherits Exception

    Public Sub New()
    End Sub

    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
