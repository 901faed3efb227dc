' Immutable pairing of an object type with the reader type for it; both fields are set only by the
' constructor.
Namespace ObjectRead.Json

  Public Class JsonReaderTypeMatch

#Region "Members"

    Public ReadOnly ReaderType As Type
    Public ReadOnly ObjectType As Type

#End Region

#Region "Constructor"

    Public Sub New(objectType As Type, readerType As Type)
      Me.ObjectType = objectType
      Me.ReaderType = readerType
    End Sub

#End Region

  End Class

End Namespace
