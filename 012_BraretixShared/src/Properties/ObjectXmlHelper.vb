' Routes XML reads and writes for any object to the ObjectXmlReader or ObjectXmlWriter that the
' object itself supplies. Every short overload fills a missing resolver with Nothing and calls an
' overload that takes all of its arguments, and only those full overloads do the work. Each full
' overload checks that the object implements IReadableObject or IWritableObject and reports a
' reader or writer of the XML type. It then creates that reader or writer with the same resolver
' and hands over the string or node. The class keeps no state between calls, so the methods can be
' called in any order.
Imports System.Xml
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Extensions
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Extensions
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Xml

Namespace Properties
   ''' <summary>
   ''' Finds an XML reader or writer for an object and forwards to it. Each method throws
   ''' InvalidOperationException when the object is not readable or writable, or has no matching
   ''' reader or writer for the resolver.
   ''' </summary>
   Public Class ObjectXmlHelper

      ''' <summary>
      ''' Only shared members are used, so no instance can be created.
      ''' </summary>
      Private Sub New()
      End Sub

#Region " Read "

      ''' <summary>
      ''' Reads a whole XML string into the object with the default reader lookup, by delegating to
      ''' the resolver overload.
      ''' </summary>
      Public Shared Sub ReadFromXml(ByVal objectToRead As Object, ByVal xml As String)
         ' The cast selects the resolver overload. A bare Nothing would also match the
         ' XmlTypeNameResolver overload.
         ReadFromXml(objectToRead, xml, CType(Nothing, ObjectReaderResolver))
      End Sub

      ''' <summary>
      ''' The same readerResolver goes to both HasReader and CreateReader, so the check and the
      ''' creation consult one resolver, and CreateReader runs only after HasReader returned True.
      ''' </summary>
      Public Shared Sub ReadFromXml(ByVal objectToRead As Object, ByVal xml As String, ByVal readerResolver As ObjectReaderResolver)
         ' AndAlso ensures HasReader is only called when the object is an IReadableObject.
         If TypeOf objectToRead Is IReadableObject AndAlso DirectCast(objectToRead, IReadableObject).HasReader(Of ObjectXmlReader)(readerResolver) Then
            DirectCast(objectToRead, IReadableObject).CreateReader(Of ObjectXmlReader)(readerResolver).ReadFromXml(xml)
         Else
            ' When objectToRead is Nothing, the TypeOf test is False and GetType on this line
            ' raises NullReferenceException before the message is built.
            Throw New InvalidOperationException(String.Format("{0} cannot be read from xml.", objectToRead.GetType().FullName))
         End If
      End Sub

      ''' <summary>
      ''' Reads a string with a type-name resolver while leaving reader lookup to the default.
      ''' </summary>
      Public Shared Sub ReadFromXml(ByVal objectToRead As Object, ByVal xml As String, ByVal nameResolver As XmlTypeNameResolver)
         ' Only one four-parameter overload exists, so a bare Nothing is unambiguous here.
         ReadFromXml(objectToRead, xml, nameResolver, Nothing)
      End Sub

      ''' <summary>
      ''' The nameResolver plays no part in choosing the reader; only readerResolver does, and
      ''' nameResolver is passed solely to the reader's ReadFromXml.
      ''' </summary>
      Public Shared Sub ReadFromXml(ByVal objectToRead As Object, ByVal xml As String, ByVal nameResolver As XmlTypeNameResolver, ByVal readerResolver As ObjectReaderResolver)
         If TypeOf objectToRead Is IReadableObject AndAlso _
                DirectCast(objectToRead, IReadableObject).HasReader(Of ObjectXmlReader)(readerResolver) Then
            DirectCast(objectToRead, IReadableObject).CreateReader(Of ObjectXmlReader)(readerResolver).ReadFromXml(xml, nameResolver)
         Else
            Throw New InvalidOperationException(String.Format("{0} cannot be read from xml.", objectToRead.GetType().FullName))
         End If
      End Sub

      ''' <summary>
      ''' Reads from an existing node with the default reader lookup and without the inContainerNode
      ''' flag.
      ''' </summary>
      Public Shared Sub ReadFromXmlNode(ByVal objectToRead As Object, ByVal node As XmlNode)
         ' The cast keeps Nothing from also matching the overload with a Boolean inContainerNode.
         ReadFromXmlNode(objectToRead, node, CType(Nothing, ObjectReaderResolver))
      End Sub

      ''' <summary>
      ''' Node counterpart of the string resolver overload; the node is handed to the reader as it
      ''' is.
      ''' </summary>
      Public Shared Sub ReadFromXmlNode(ByVal objectToRead As Object, ByVal node As XmlNode, ByVal readerResolver As ObjectReaderResolver)
         If TypeOf objectToRead Is IReadableObject AndAlso _
                DirectCast(objectToRead, IReadableObject).HasReader(Of ObjectXmlReader)(readerResolver) Then
            DirectCast(objectToRead, IReadableObject).CreateReader(Of ObjectXmlReader)(readerResolver).ReadFromXmlNode(node)
         Else
            Throw New InvalidOperationException(String.Format("{0} cannot be read from xml.", objectToRead.GetType().FullName))
         End If
      End Sub

      ''' <summary>
      ''' Keeps inContainerNode and leaves reader lookup to the default by passing Nothing as the
      ''' resolver; only one four-parameter ReadFromXmlNode exists, so no cast is needed.
      ''' </summary>
      Public Shared Sub ReadFromXmlNode(ByVal objectToRead As Object, ByVal node As XmlNode, ByVal inContainerNode As Boolean)
         ReadFromXmlNode(objectToRead, node, inContainerNode, Nothing)
      End Sub

      ''' <summary>
      ''' inContainerNode is passed through untouched, so what it means is decided by
      ''' ObjectXmlReader and not by this helper.
      ''' </summary>
      Public Shared Sub ReadFromXmlNode(ByVal objectToRead As Object, ByVal node As XmlNode, ByVal inContainerNode As Boolean, ByVal readerResolver As ObjectReaderResolver)
         If TypeOf objectToRead Is IReadableObject AndAlso _
                DirectCast(objectToRead, IReadableObject).HasReader(Of ObjectXmlReader)(readerResolver) Then
            DirectCast(objectToRead, IReadableObject).CreateReader(Of ObjectXmlReader)(readerResolver).ReadFromXmlNode(node, inContainerNode)
         Else
            Throw New InvalidOperationException(String.Format("{0} cannot be read from xml.", objectToRead.GetType().FullName))
         End If
      End Sub

#End Region

#Region " Write "

      ''' <summary>
      ''' Serializes the object to a string with the default writer lookup.
      ''' </summary>
      Public Shared Function WriteToXml(ByVal objectToWrite As Object) As String
         ' The cast selects the resolver overload over the XmlTypeNameResolver one.
         Return WriteToXml(objectToWrite, CType(Nothing, ObjectWriterResolver))
      End Function

      ''' <summary>
      ''' Mirrors the read path: HasWriter guards CreateWriter, both receive the same
      ''' writerResolver, and the writer's string is returned unchanged.
      ''' </summary>
      Public Shared Function WriteToXml(ByVal objectToWrite As Object, ByVal writerResolver As ObjectWriterResolver) As String
         If TypeOf objectToWrite Is IWritableObject AndAlso _
                DirectCast(objectToWrite, IWritableObject).HasWriter(Of ObjectXmlWriter)(writerResolver) Then
            Return DirectCast(objectToWrite, IWritableObject).CreateWriter(Of ObjectXmlWriter)(writerResolver).WriteToXml()
         Else
            ' A Nothing objectToWrite also fails the TypeOf test and throws from GetType on this
            ' line.
            Throw New InvalidOperationException(String.Format("{0} cannot be written to xml.", objectToWrite.GetType().FullName))
         End If
      End Function

      ''' <summary>
      ''' The only three-parameter WriteToXml takes an ObjectWriterResolver as its third argument,
      ''' so a bare Nothing binds there without a cast.
      ''' </summary>
      Public Shared Function WriteToXml(ByVal objectToWrite As Object, ByVal nameResolver As XmlTypeNameResolver) As String
         Return WriteToXml(objectToWrite, nameResolver, Nothing)
      End Function

      ''' <summary>
      ''' writerResolver alone decides which writer is created; nameResolver is only forwarded to
      ''' the writer's WriteToXml.
      ''' </summary>
      Public Shared Function WriteToXml(ByVal objectToWrite As Object, ByVal nameResolver As XmlTypeNameResolver, ByVal writerResolver As ObjectWriterResolver) As String
         If TypeOf objectToWrite Is IWritableObject AndAlso _
                DirectCast(objectToWrite, IWritableObject).HasWriter(Of ObjectXmlWriter)(writerResolver) Then
            Return DirectCast(objectToWrite, IWritableObject).CreateWriter(Of ObjectXmlWriter)(writerResolver).WriteToXml(nameResolver)
         Else
            Throw New InvalidOperationException(String.Format("{0} cannot be written to xml.", objectToWrite.GetType().FullName))
         End If
      End Function

      ''' <summary>
      ''' Writes into the given node with the default writer lookup and without the
      ''' createContainerNode flag.
      ''' </summary>
      Public Shared Function WriteToXmlNode(ByVal objectToWrite As Object, ByVal node As XmlNode) As XmlNode
         ' The cast keeps Nothing from also matching the overload with a Boolean
         ' createContainerNode.
         Return WriteToXmlNode(objectToWrite, node, CType(Nothing, ObjectWriterResolver))
      End Function

      ''' <summary>
      ''' Returns whatever node the writer's WriteToXmlNode gives back, so which node that is
      ''' depends on ObjectXmlWriter.
      ''' </summary>
      Public Shared Function WriteToXmlNode(ByVal objectToWrite As Object, ByVal node As XmlNode, ByVal writerResolver As ObjectWriterResolver) As XmlNode
         If TypeOf objectToWrite Is IWritableObject AndAlso _
                DirectCast(objectToWrite, IWritableObject).HasWriter(Of ObjectXmlWriter)(writerResolver) Then
            Return DirectCast(objectToWrite, IWritableObject).CreateWriter(Of ObjectXmlWriter)(writerResolver).WriteToXmlNode(node)
         Else
            Throw New InvalidOperationException(String.Format("{0} cannot be written to xml.", objectToWrite.GetType().FullName))
         End If
      End Function

      ''' <summary>
      ''' Keeps createContainerNode and passes Nothing as the writer resolver; the single
      ''' four-parameter overload makes this unambiguous.
      ''' </summary>
      Public Shared Function WriteToXmlNode(ByVal objectToWrite As Object, ByVal node As XmlNode, ByVal createContainerNode As Boolean) As XmlNode
         Return WriteToXmlNode(objectToWrite, node, createContainerNode, Nothing)
      End Function

      ''' <summary>
      ''' createContainerNode is passed through unchanged, so the writer decides whether a container
      ''' node is made around the output.
      ''' </summary>
      Public Shared Function WriteToXmlNode(ByVal objectToWrite As Object, ByVal node As XmlNode, ByVal createContainerNode As Boolean, ByVal writerResolver As ObjectWriterResolver) As XmlNode
         If TypeOf objectToWrite Is IWritableObject AndAlso _
                DirectCast(objectToWrite, IWritableObject).HasWriter(Of ObjectXmlWriter)(writerResolver) Then
            Return DirectCast(objectToWrite, IWritableObject).CreateWriter(Of ObjectXmlWriter)(writerResolver).WriteToXmlNode(node, createContainerNode)
         Else
            Throw New InvalidOperationException(String.Format("{0} cannot be written to xml.", objectToWrite.GetType().FullName))
         End If
      End Function

#End Region


   End Class
End Namespace
