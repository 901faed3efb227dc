''' <summary>
''' Distinct exception type whose four constructors only forward to the matching Exception
''' constructors, including the protected one used for deserialization.
''' </summary>
Public Class BacnetException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)

    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
