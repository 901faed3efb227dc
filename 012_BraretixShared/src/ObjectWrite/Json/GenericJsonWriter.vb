' Typed base for JSON writers: it casts the untyped ObjectToWrite to T, and it reports that it can
' write any type assignable to T.
Namespace ObjectWrite.Json
''' <summary>
''' Base class for Generic JSON Writer
''' </summary>
Public MustInherit Class GenericJsonWriter(Of T) : Inherits ObjectJsonWriter

  Public Shadows Property ObjectToWrite As T
    Get
      Return CType(MyBase.ObjectToWrite, T)
    End Get
    Set(value As T)
      MyBase.ObjectToWrite = value
    End Set
  End Property

  Public Overrides Function CanWrite(objectType As Type) As Boolean

    ' For example, when T is IEnumerable(Of String), a List(Of String) is accepted.
    Return GetType(T).IsAssignableFrom(objectType)

  End Function

End Class
End Namespace
