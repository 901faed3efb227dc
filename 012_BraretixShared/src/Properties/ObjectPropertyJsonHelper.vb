' Shared JSON entry points for a single ObjectProperty. Reading, text writing and the
' four-argument write pass the property to ObjectJsonHelper as an ordinary object. The
' three-argument write, used by ObjectPropertyContainerJsonWriter for each property, asks the
' property for its own ObjectPropertyJsonWriter instead.
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectWrite.Extensions

Namespace Properties
   ''' <summary>
   ''' An helper class providing json read / write services for object properties.
   ''' </summary>
   ''' <remarks></remarks>
   Public Class ObjectPropertyJsonHelper

      ''' <summary>
      ''' Private so only the Shared members are used.
      ''' </summary>
      Private Sub New()

      End Sub

#Region "Read object from JSON"
      Public Shared Sub ReadFromJToken(ByVal prop As ObjectProperty, ByVal node As JContainer, ByVal inContainerNode As Boolean, ByVal readerResolver As ObjectReaderResolver)
         ObjectJsonHelper.ReadFromJToken(prop, node, inContainerNode, readerResolver)
      End Sub
#End Region

#Region "Write object to JSON"
      Public Shared Function WriteToJson(ByVal prop As ObjectProperty, ByVal writerResolver As ObjectWriterResolver) As String
         Return ObjectJsonHelper.WriteToJson(prop, writerResolver)
      End Function
      ''' <summary>
      ''' createContainerNode is forwarded unchanged, while the three-argument overload leaves that
      ''' choice to the property writer.
      ''' </summary>
      Public Shared Function WriteToJToken(ByVal prop As ObjectProperty, ByVal node As JToken, ByVal createContainerNode As Boolean, ByVal writerResolver As ObjectWriterResolver) As JToken
         Return ObjectJsonHelper.WriteToJToken(prop, node, createContainerNode, writerResolver)
      End Function
      Public Shared Function WriteToJToken(ByVal prop As ObjectProperty, ByVal parentNode As JToken, ByVal writerResolver As ObjectWriterResolver) As JToken
         ' TypeOf guards the CType casts; a property that is not writable or has no
         ' ObjectPropertyJsonWriter from the resolver ends in InvalidOperationException naming its
         ' type.
         If TypeOf prop Is IWritableObject AndAlso CType(prop, IWritableObject).HasWriter(Of ObjectPropertyJsonWriter)(writerResolver) Then
            '
            ' When the property writes itself, it creates a token node.
            '
            Return CType(prop, IWritableObject).CreateWriter(Of ObjectPropertyJsonWriter)(writerResolver).WriteToJToken(parentNode)
         End If
         Throw New InvalidOperationException(String.Format("{0} cannot be written to json.", prop.GetType().FullName))
      End Function
#End Region

   End Class
End Namespace
