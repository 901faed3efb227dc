' Raised by MessageDecoder when the data is too short, when a String or Raw member names no size
' member, or when a named size value was never decoded; it offers the standard exception
' constructors, including the serialization one.
Option Explicit On
Option Strict On


Namespace Lon.AX.Protocol.v2


    <Serializable()>
    Public Class DecoderException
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

End Namespace
