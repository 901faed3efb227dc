' Attribute naming the JSON reader class for a type, narrowing the base check from ObjectReader to
' ObjectJsonReader.
Namespace ObjectRead.Json
  ''' <summary>
  ''' Specifies the Json object reader object for a type.
  ''' </summary>
  Public Class ObjectJsonReaderAttribute
    Inherits ObjectReaderAttribute

#Region "Constructor"

    Public Sub New(readerType As Type)
      MyBase.New(readerType)

      ' Nothing is still accepted, and in that case the base HasReader reports False.
      If readerType IsNot Nothing AndAlso Not GetType(ObjectJsonReader).IsAssignableFrom(readerType) Then
        Throw New ArgumentException(String.Format("{0} does not inherit from {1}", readerType.FullName, GetType(ObjectJsonReader).Name), NameOf(readerType))
      End If
    End Sub

#End Region

  End Class

End Namespace
