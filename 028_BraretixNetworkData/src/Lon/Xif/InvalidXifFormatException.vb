' Custom exception type offering the usual four constructors; it adds no members of its own.
Namespace Lon.Xif
    <Serializable()>
    Public Class InvalidXifFormatException
        Inherits Exception

        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        ''' <summary>
        ''' Called when a serialized exception is rebuilt, which goes with the Serializable
        ''' attribute above.
        ''' </summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class
End Namespace
