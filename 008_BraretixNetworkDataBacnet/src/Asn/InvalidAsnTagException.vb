' Exception raised while decoding tags: an unclosed or mismatched tag, an unrecognized tag type,
' or a data length exceeding the remaining stream.
Imports System.Runtime.Serialization

Namespace Asn
    <Serializable()> _
    Public Class InvalidAsnTagException
        Inherits Exception

#Region "Ctor"

        Public Sub New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        ''' <summary>
        ''' Rebuilds the exception from serialized data, which the Serializable attribute requires.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

    End Class
End Namespace
