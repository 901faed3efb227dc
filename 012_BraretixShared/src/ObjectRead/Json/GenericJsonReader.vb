' Typed layer over ObjectJsonReader: ObjectToRead is exposed as T, and CanRead accepts T or any
' subtype, which the base ObjectToRead setter checks before storing.
Imports Newtonsoft.Json.Linq

Namespace ObjectRead.Json
  ''' <summary>
  ''' Allows read contents of a generic type from Json nodes
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <remarks></remarks>
  Public MustInherit Class GenericJsonReader(Of T)
    Inherits ObjectJsonReader

#Region "Constructor"

    Protected Sub New()

    End Sub

#End Region

#Region "Implementation"

    Public Overloads Property ObjectToRead As T
      Get
        Return CType(MyBase.ObjectToRead, T)
      End Get
      Set(value As T)
        MyBase.ObjectToRead = value
      End Set
    End Property

#End Region

#Region "Object Reader Implementation"

    Public Overrides Function CanRead(objectType As System.Type) As Boolean
      ' e.g. with T as a base class, an instance of a derived class passes.
      Return GetType(T).IsAssignableFrom(objectType)
    End Function

#End Region

  End Class

End Namespace
