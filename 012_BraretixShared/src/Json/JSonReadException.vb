Imports Newtonsoft.Json.Linq

Namespace Json

  ''' <summary>
  ''' Raised when a value cannot be read at a path under a JSON node.
  ''' </summary>
  Public Class JSonReadException
    Inherits Exception

    Public ReadOnly Property Node As JToken

    Public ReadOnly Property Path As String

    Public Sub New(node As JToken, path As String, message As String)
      Me.New(node, path, message, Nothing)
    End Sub

    Public Sub New(node As JToken, path As String, message As String, innerException As Exception)
      MyBase.New(message, innerException)
      _Node = node
      _Path = path
    End Sub

  End Class

End Namespace
