' A serializable exception with the four standard constructors, carrying nothing beyond a message
' and an optional inner exception.
Imports System.Runtime.Serialization

Namespace Configuration
  <Serializable>
  Public Class RelationshipException
    Inherits Exception

    Public Sub New()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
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
