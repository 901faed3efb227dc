' Extension methods let any IWritableObject ask a writer resolver whether a writer of type T
' exists for its runtime type, and create that writer already bound to the object. When no
' resolver is passed, ObjectWriterResolver.Default is used.
Imports System.Runtime.CompilerServices

Namespace ObjectWrite.Extensions
  Public Module WritableObjectExtensions


    <Extension()>
    Public Function HasWriter(Of T As ObjectWriter)(ByVal thisObject As IWritableObject, Optional ByVal writerResolver As ObjectWriterResolver = Nothing) As Boolean

      Return If(writerResolver Is Nothing, ObjectWriterResolver.Default.HasWriter(Of T)(thisObject.GetType), writerResolver.HasWriter(Of T)(thisObject.GetType))

    End Function

    <Extension()>
    Public Function CreateWriter(Of T As ObjectWriter)(ByVal thisObject As IWritableObject, Optional ByVal writerResolver As ObjectWriterResolver = Nothing) As T

      Dim writer As ObjectWriter = CType(If(writerResolver Is Nothing, ObjectWriterResolver.Default.CreateWriter(Of T)(thisObject.GetType), writerResolver.CreateWriter(Of T)(thisObject.GetType)), ObjectWriter)
      ' The writer is bound here so that callers get a writer that is ready to write. Casting
      ' through ObjectWriter lets ObjectToWrite be set before the result is returned as T.
      writer.ObjectToWrite = thisObject

      Return CType(writer, T)
    End Function


  End Module

End Namespace
