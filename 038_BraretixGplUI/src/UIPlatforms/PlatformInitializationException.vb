' Declares a serializable application exception with the usual constructors: one with no
' arguments, one with a message, one with a message and an inner exception, and a protected one
' that rebuilds an instance from serialized data.
Namespace UIPlatforms
    <Serializable()> _
    Public Class PlatformInitializationException
        Inherits ApplicationException

        Public Sub New()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class
End Namespace
