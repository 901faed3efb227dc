' Static entry point for reading and writing an ObjectProperty as XML. The read methods and most
' write methods forward their arguments unchanged to ObjectXmlHelper, so their handling of nodes,
' name resolvers and container flags is decided there. The overload that takes a callback for
' custom attributes is different: it obtains an ObjectPropertyXmlWriter through the writer
' resolver and calls that writer directly.
Imports System.Xml
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Extensions
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Xml

Namespace Properties

   ''' <summary>
   ''' Provides specialized methods for xml serialization/deserialization for <see cref="ObjectProperty"/> instances.
   ''' </summary>
   Public Class ObjectPropertyXmlHelper

      ''' <summary>
      ''' The private constructor prevents instances; every member is Shared.
      ''' </summary>
      Private Sub New()
      End Sub

#Region " Read "

      Public Shared Sub ReadFromXml(ByVal prop As ObjectProperty, ByVal xml As String, ByVal readerResolver As ObjectReaderResolver)
         ObjectXmlHelper.ReadFromXml(prop, xml, readerResolver)
      End Sub

      Public Shared Sub ReadFromXml(ByVal prop As ObjectProperty, ByVal xml As String, ByVal nameResolver As XmlTypeNameResolver, ByVal readerResolver As ObjectReaderResolver)
         ObjectXmlHelper.ReadFromXml(prop, xml, nameResolver, readerResolver)
      End Sub

      Public Shared Sub ReadFromXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode, ByVal readerResolver As ObjectReaderResolver)
         ObjectXmlHelper.ReadFromXmlNode(prop, node, readerResolver)
      End Sub

      ''' <summary>
      ''' inContainerNode is passed through as given; ObjectXmlHelper decides what it changes.
      ''' </summary>
      Public Shared Sub ReadFromXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode, ByVal inContainerNode As Boolean, ByVal readerResolver As ObjectReaderResolver)
         ObjectXmlHelper.ReadFromXmlNode(prop, node, inContainerNode, readerResolver)
      End Sub

#End Region

#Region " Write "

      Public Shared Function WriteToXml(ByVal prop As ObjectProperty, ByVal writerResolver As ObjectWriterResolver) As String
         Return ObjectXmlHelper.WriteToXml(prop, writerResolver)
      End Function

      Public Shared Function WriteToXml(ByVal prop As ObjectProperty, ByVal nameResolver As XmlTypeNameResolver, ByVal writerResolver As ObjectWriterResolver) As String
         Return ObjectXmlHelper.WriteToXml(prop, nameResolver, writerResolver)
      End Function

      Public Shared Function WriteToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode, ByVal writerResolver As ObjectWriterResolver) As XmlNode
         Return ObjectXmlHelper.WriteToXmlNode(prop, node, writerResolver)
      End Function

      Public Shared Function WriteToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode, ByVal createContainerNode As Boolean, ByVal writerResolver As ObjectWriterResolver) As XmlNode
         Return ObjectXmlHelper.WriteToXmlNode(prop, node, createContainerNode, writerResolver)
      End Function

      Public Shared Function WriteToXmlNode(ByVal prop As ObjectProperty, _
                                              ByVal parentNode As XmlNode, _
                                              ByVal customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, XmlNode), _
                                              ByVal writerResolver As ObjectWriterResolver) As XmlNode

         ' Two conditions must hold: the property implements IWritableObject, and the resolver has
         ' an ObjectPropertyXmlWriter for it. The writer then receives the parent node and the
         ' callback.
         If TypeOf prop Is IWritableObject AndAlso DirectCast(prop, IWritableObject).HasWriter(Of ObjectPropertyXmlWriter)(writerResolver) Then
            Return DirectCast(prop, IWritableObject).CreateWriter(Of ObjectPropertyXmlWriter)(writerResolver).WriteToXmlNode(parentNode, customAttributesWriterCallback)
         Else
            ' Unlike the other write overloads, this one has no fallback to ObjectXmlHelper. A
            ' property without a matching writer raises InvalidOperationException naming its
            ' runtime type, and a Nothing prop fails on GetType.
            Throw New InvalidOperationException(String.Format("{0} cannot be written to xml.", prop.GetType().FullName))
         End If

      End Function

#End Region

   End Class

End Namespace
