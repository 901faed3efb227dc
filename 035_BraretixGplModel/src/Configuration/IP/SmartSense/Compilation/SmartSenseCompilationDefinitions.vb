' Holds the enumerations gathered for a SmartSense compilation and turns them into XML.
' AddEnumeration on the collection keys each Enumeration by the index that the module's own
' enumeration manager gives its FullKey, and merges modules sharing that index into one entry.
' Each entry's writer builds an Enumeration element, with one Member child per member, in a
' scratch document. The collection writer compares entries by compilation id, and a separate
' writer puts a definition's name and value on one element as attributes.
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.CustomEnumerations
Imports System.Xml

Namespace Configuration.IP.SmartSense.Compilation


  Public Class SmartSenseCompilationDefinitionXmlWriter
    Inherits SmartSenseObjectGenericXmlWriter(Of SmartSenseCompilationDefinition)

    ''' <summary>
    ''' With createContainerNode False, both attributes land on the caller's node, and any name or
    ''' value attributes already there are the ones passed to XmlTools.SetAttributeValue.
    ''' </summary>
    Protected Overrides Function InternalWriteToXmlNode(ByVal node As XmlNode, ByVal createContainerNode As Boolean) As XmlNode


      '-- 1. Setup the target node
      ' Add the "Definition" child node, or use current node and append directly content.
      Dim n = If(createContainerNode, XmlTools.AppendElement(node, "Definition"), node)
      XmlTools.SetAttributeValue("name", n, ObjectToWrite.Name)
      XmlTools.SetAttributeValue("value", n, ObjectToWrite.Value)

      '-- 4. Return result node
      Return n
    End Function


  End Class

  ''' <summary>
  ''' One entry per compilation id, listing every module resource that contributed that enumeration.
  ''' </summary>
  <ObjectXmlWriter(GetType(SmartSenseCompilationEnumerationXmlWriter))>
  Public Class SmartSenseCompilationEnumeration
    Implements IWritableObject
    Public ReadOnly Property Enumeration As Enumeration

    Public ReadOnly Property CompilationId As Integer

    ''' <summary>
    ''' Growing this set is how AddEnumeration merges contributors. Adding the same module instance
    ''' twice keeps a single entry.
    ''' </summary>
    Public ReadOnly Property Modules As HashSet(Of SmartSenseModuleResource) = New HashSet(Of SmartSenseModuleResource)

    Public Sub New(enumeration As Enumeration, compilationId As Integer)
      Me.Enumeration = enumeration
      Me.CompilationId = compilationId
    End Sub
  End Class

  ''' <summary>
  ''' The rule kept by Add and AddEnumeration is that no two distinct entries share a CompilationId.
  ''' </summary>
  <XmlElementName("Enumerations")>
  <ObjectXmlWriter(GetType(SmartSenseCompilationEnumerationCollectionXmlWriter))>
  Public Class SmartSenseCompilationEnumerationCollection
    Implements ICollection(Of SmartSenseCompilationEnumeration)
    Implements IWritableObject

#Region "Collection management"

    Private m_Elements As List(Of SmartSenseCompilationEnumeration) = New List(Of SmartSenseCompilationEnumeration)


    Public ReadOnly Property Count As Integer Implements ICollection(Of SmartSenseCompilationEnumeration).Count
      Get
        Return m_Elements.Count
      End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of SmartSenseCompilationEnumeration).IsReadOnly
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Null input throws. Input the list already contains is ignored. A different object reusing a
    ''' stored CompilationId throws instead of being added.
    ''' </summary>
    Public Sub Add(element As SmartSenseCompilationEnumeration) Implements ICollection(Of SmartSenseCompilationEnumeration).Add

      ' asserts the element to add is not null
      If element Is Nothing Then
        Throw New ArgumentNullException("element", "Collection element cannot be null")
      End If

      ' checks if the element already exists in the collection ?
      If Contains(element) Then
        Return
      End If

      Dim e = m_Elements.FirstOrDefault(Function(v) v.CompilationId = element.CompilationId)

      If e IsNot Nothing AndAlso Not ReferenceEquals(e, element) Then
        Throw New InvalidOperationException("Invalid compilation enumeration duplicate.")
      End If

      m_Elements.Add(element)
    End Sub

    Private Function ComputeCompilationId(enumeration As Enumeration, manager As SmartSenseEnumerationManager) As Integer
      Return manager.GetEnumerationIndex(enumeration.FullKey)
    End Function

    ''' <summary>
    ''' The id comes from the module's manager, so two modules whose managers both give index 3 for
    ''' the key share one entry. The first call creates it with Modules {A}, and the second returns
    ''' that same entry with Modules {A, B}.
    ''' </summary>
    Public Function AddEnumeration(enumeration As Enumeration, [module] As SmartSenseModuleResource) As SmartSenseCompilationEnumeration
      Dim compilationId = ComputeCompilationId(enumeration, [module].EnumerationManager)

      Dim existing = GetCompilationEnumeration(compilationId)

      If existing IsNot Nothing Then
        existing.Modules.Add([module])
        Return existing
      Else
        Dim newEnumeration = New SmartSenseCompilationEnumeration(enumeration, compilationId)
        newEnumeration.Modules.Add([module])
        ' Adds straight to the list instead of through Add. That is sound because the lookup just
        ' above found no entry with this id.
        m_Elements.Add(newEnumeration)
        Return newEnumeration
      End If
    End Function

    Public Sub Clear() Implements ICollection(Of SmartSenseCompilationEnumeration).Clear
      m_Elements.Clear()
    End Sub

    Public Function Remove(element As SmartSenseCompilationEnumeration) As Boolean Implements ICollection(Of SmartSenseCompilationEnumeration).Remove
      Return m_Elements.Remove(element)
    End Function

    Public Function Contains(element As SmartSenseCompilationEnumeration) As Boolean Implements ICollection(Of SmartSenseCompilationEnumeration).Contains
      Return m_Elements.Contains(element)
    End Function

    Public Function GetCompilationEnumeration(compilationId As Integer) As SmartSenseCompilationEnumeration
      Return m_Elements.FirstOrDefault(Function(v) v.CompilationId = compilationId)
    End Function

    ''' <summary>
    ''' Matches by reference, not by key, and returns the first match or Nothing.
    ''' </summary>
    Public Function GetCompilationEnumeration(enumeration As Enumeration) As SmartSenseCompilationEnumeration
      Return m_Elements.FirstOrDefault(Function(v) v.Enumeration Is enumeration)
    End Function

    ''' <summary>
    ''' Returns an empty list, never Nothing, when no entry refers to this exact Enumeration
    ''' instance.
    ''' </summary>
    Public Function GetCompilationEnumerations(enumeration As Enumeration) As List(Of SmartSenseCompilationEnumeration)
      Return Me.Where(Function(v) v.Enumeration Is enumeration).ToList()
    End Function

    Public Sub CopyTo(array() As SmartSenseCompilationEnumeration, arrayIndex As Integer) Implements ICollection(Of SmartSenseCompilationEnumeration).CopyTo
      m_Elements.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of SmartSenseCompilationEnumeration) Implements IEnumerable(Of SmartSenseCompilationEnumeration).GetEnumerator
      Return m_Elements.GetEnumerator
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return m_Elements.GetEnumerator

    End Function

#End Region

  End Class

  Public Class SmartSenseCompilationEnumerationCollectionXmlWriter
    Inherits GenericCollectionXmlWriter(Of SmartSenseCompilationEnumeration)

    Protected Overrides ReadOnly Property ComparisonPredicate As Comparison(Of SmartSenseCompilationEnumeration)
      Get
        ' Negative when item1 has the lower id, so entries with ids 9, 2 and 5 order as 2, 5, 9.
        Return Function(item1 As SmartSenseCompilationEnumeration, item2 As SmartSenseCompilationEnumeration) item1.CompilationId.CompareTo(item2.CompilationId)
      End Get
    End Property

  End Class


  Public Class SmartSenseCompilationEnumerationXmlWriter
    Inherits SmartSenseObjectGenericXmlWriter(Of SmartSenseCompilationEnumeration)

    ''' <summary>
    ''' The returned node is the root of the scratch document, not any node that ends up under the
    ''' caller's node.
    ''' </summary>
    Protected Overrides Function InternalWriteToXmlNode(node As XmlNode, createContainerNode As Boolean) As XmlNode
      Dim doc As XmlDocument = New XmlDocument()
      doc.LoadXml(Me.GetSerializationXml)

      XmlTools.ImportNodeIntoNode(doc.DocumentElement, node)
      Return doc.DocumentElement
    End Function

    Private Function GetSerializationXml() As String
      Dim content As Text.StringBuilder = New Text.StringBuilder
      Dim xwSettings = New XmlWriterSettings
      ' Without the declaration, the string is a bare element that LoadXml in
      ' InternalWriteToXmlNode accepts as the document root.
      xwSettings.OmitXmlDeclaration = True
      xwSettings.Indent = True

      Using xw As XmlWriter = XmlWriter.Create(content, xwSettings)
        Me.WriteXml(xw)
        ' Closes any element WriteXml left open before the builder is read.
        xw.WriteEndDocument()
        xw.Close()
      End Using

      Return content.ToString()
    End Function

    Private Sub WriteXml(writer As XmlWriter)

      writer.WriteStartElement("Enumeration")
      writer.WriteAttributeString("id", CStr(Me.ObjectToWrite.CompilationId))
      writer.WriteAttributeString("name", Me.ObjectToWrite.Enumeration.Name)


      For Each member In Me.ObjectToWrite.Enumeration.Members
        writer.WriteStartElement("Member")

        ' Every member must be a FixedValueEnumerationMember or a RangeEnumerationMember. Any
        ' other type makes the DirectCast below throw InvalidCastException.
        If TypeOf member Is FixedValueEnumerationMember Then
          writer.WriteAttributeString("value", DirectCast(member, FixedValueEnumerationMember).NumericValue.ToString(Globalization.CultureInfo.InvariantCulture))
        Else
          ' A range member is written by its start value only, so a range from 10 to 20 appears as
          ' value="10".
          writer.WriteAttributeString("value", DirectCast(member, RangeEnumerationMember).StartValue.ToString(Globalization.CultureInfo.InvariantCulture))
        End If

        writer.WriteAttributeString("text", member.TextValue)
        writer.WriteEndElement()

      Next

      writer.WriteEndElement()
    End Sub
  End Class

End Namespace
