' Gives shared entry points that read an object from JSON text or a Json.NET container, and write
' an object to JSON text or into a token, so the caller never builds a reader or writer itself.
' Each method checks that the object is an IReadableObject or IWritableObject with an
' ObjectJsonReader or ObjectJsonWriter available through the given resolver. It then asks the
' object to create that reader or writer and hands the work to it. Overloads without a resolver
' pass Nothing to the fullest overload, and an object with no such reader or writer raises an
' InvalidOperationException naming its type.
Imports Braretix.Shared.ObjectRead
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Extensions
Imports Braretix.Shared.ObjectWrite.Extensions

Namespace Properties
   ''' <summary>
   ''' An helper class providing json read / write services for objects.
   ''' </summary>
   ''' <remarks></remarks>
   Public Class ObjectJsonHelper

      ''' <summary>
      ''' Private so the class cannot be instantiated; every member is Shared.
      ''' </summary>
      Private Sub New()

      End Sub

#Region "Read object from JSON"
      Public Shared Sub ReadFromJson(ByVal objectToRead As Object, ByVal json As String)
         ReadFromJson(objectToRead, json, Nothing)
      End Sub
      ''' <summary>
      ''' TryCast leaves readable as Nothing for an object that does not implement IReadableObject,
      ''' so such objects reach the exception just like objects whose HasReader returns False.
      ''' </summary>
      Public Shared Sub ReadFromJson(ByVal objectToRead As Object, ByVal json As String, ByVal readerResolver As ObjectReaderResolver)
         Dim readable = TryCast(objectToRead, IReadableObject)
         If readable IsNot Nothing AndAlso readable.HasReader(Of ObjectJsonReader)(readerResolver) Then
            readable.CreateReader(Of ObjectJsonReader)(readerResolver).ReadFromJson(json)
            Return
         End If
         Throw New InvalidOperationException(String.Format("{0} cannot be read from json.", objectToRead.GetType().FullName))
      End Sub
      Public Shared Sub ReadFromJToken(ByVal objectToRead As Object, ByVal node As JContainer)
         ' Nothing is cast to ObjectReaderResolver so this call binds to the resolver overload; a
         ' bare Nothing would also convert to Boolean and match the inContainerNode overload.
         ReadFromJToken(objectToRead, node, CType(Nothing, ObjectReaderResolver))
      End Sub
      Public Shared Sub ReadFromJToken(ByVal objectToRead As Object, ByVal node As JContainer, ByVal readerResolver As ObjectReaderResolver)
         Dim readable = TryCast(objectToRead, IReadableObject)
         If readable IsNot Nothing AndAlso readable.HasReader(Of ObjectJsonReader)(readerResolver) Then
            readable.CreateReader(Of ObjectJsonReader)(readerResolver).ReadFromJToken(node)
            Return
         End If
         Throw New InvalidOperationException(String.Format("{0} cannot be read from json.", objectToRead.GetType().FullName))
      End Sub
      Public Shared Sub ReadFromJToken(ByVal objectToRead As Object, ByVal node As JContainer, ByVal inContainerNode As Boolean)
         ReadFromJToken(objectToRead, node, inContainerNode, Nothing)
      End Sub
      ''' <summary>
      ''' inContainerNode goes unchanged to the reader's ReadFromJToken; the container reader in
      ''' this folder reaches here with False for each property.
      ''' </summary>
      Public Shared Sub ReadFromJToken(ByVal objectToRead As Object, ByVal node As JContainer, ByVal inContainerNode As Boolean, ByVal readerResolver As ObjectReaderResolver)
         Dim readable = TryCast(objectToRead, IReadableObject)
         If readable IsNot Nothing AndAlso readable.HasReader(Of ObjectJsonReader)(readerResolver) Then
            readable.CreateReader(Of ObjectJsonReader)(readerResolver).ReadFromJToken(node, inContainerNode)
            Return
         End If
         Throw New InvalidOperationException(String.Format("{0} cannot be read from json.", objectToRead.GetType().FullName))
      End Sub
#End Region

#Region "Write object to JSON"
      Public Shared Function WriteToJson(ByVal objectToWrite As Object) As String
         Return WriteToJson(objectToWrite, Nothing)
      End Function
      Public Shared Function WriteToJson(ByVal objectToWrite As Object, ByVal writerResolver As ObjectWriterResolver) As String
         Dim writable = TryCast(objectToWrite, IWritableObject)
         If writable IsNot Nothing AndAlso writable.HasWriter(Of ObjectJsonWriter)(writerResolver) Then
            Return writable.CreateWriter(Of ObjectJsonWriter)(writerResolver).WriteToJson()
         End If
         Throw New InvalidOperationException(String.Format("{0} cannot be written to json.", objectToWrite.GetType().FullName))
      End Function
      Public Shared Function WriteToJToken(ByVal objectToWrite As Object, ByVal node As JToken) As JToken
         ' As with the read overloads, the cast binds this call to the resolver overload rather
         ' than the Boolean createContainerNode one.
         Return WriteToJToken(objectToWrite, node, CType(Nothing, ObjectWriterResolver))
      End Function
      Public Shared Function WriteToJToken(ByVal objectToWrite As Object, ByVal node As JToken, ByVal writerResolver As ObjectWriterResolver) As JToken
         ' Without an explicit flag, createContainerNode defaults to True.
         Return WriteToJToken(objectToWrite, node, True, writerResolver)
      End Function
      Public Shared Function WriteToJToken(ByVal objectToWrite As Object, ByVal node As JToken, ByVal createContainerNode As Boolean) As JToken
         Return WriteToJToken(objectToWrite, node, createContainerNode, Nothing)
      End Function
      ''' <summary>
      ''' The result is whatever the created writer's WriteToJToken returns for node and
      ''' createContainerNode.
      ''' </summary>
      Public Shared Function WriteToJToken(ByVal objectToWrite As Object, ByVal node As JToken, ByVal createContainerNode As Boolean, ByVal writerResolver As ObjectWriterResolver) As JToken
         Dim writable = TryCast(objectToWrite, IWritableObject)
         If writable IsNot Nothing AndAlso writable.HasWriter(Of ObjectJsonWriter)(writerResolver) Then
            Return writable.CreateWriter(Of ObjectJsonWriter)(writerResolver).WriteToJToken(node, createContainerNode)
         End If
         Throw New InvalidOperationException(String.Format("{0} cannot be written to json.", objectToWrite.GetType().FullName))
      End Function
#End Region

   End Class

End Namespace
