' Exception type for this protocol's transactions, with the standard exception constructors.
' TransactionInfo throws it when a received header announces a negative payload length.
Namespace Lon.AX.Protocol.v2
Public Class TransactionException
    Inherits Exception

#Region " Constructors "

    Public Sub New()
        MyBase.New()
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

#End Region ' Constructors

End Class
End Namespace
