' A serializable exception type that adds no state or behaviour of its own; each constructor
' passes its arguments straight to the matching base Exception constructor.
Imports System.Runtime.Serialization

Namespace Platforms

<Serializable()>
Public Class PlatformException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Required so that this Serializable exception can be deserialized.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)

    End Sub

    ''' <summary>
    ''' Keeps the wrapped exception as InnerException, so its message and stack trace stay
    ''' reachable.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)

    End Sub
End Class

End Namespace
