' Reads image sets from XML. Each ImageSet element gives an id, a name and its Member elements,
' and each member maps an integer value to an image id plus optional text. Parsing runs top-down:
' a collection reader selects descendant nodes and passes each one to the item's ReadFromXmlNode.
' That reader checks the required attributes and throws XmlException when one is empty or absent.
' Items expose read-only properties and name their XML writer classes through ObjectXmlWriter
' attributes.
Imports System.Xml
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense

#Region "Image set"

  <ObjectXmlWriter(GetType(SmartSenseImageSetXmlWriter))>
  Public Class SmartSenseImageSet
    Implements IWritableObject

    Private m_Id As Integer = -1
    Private m_Name As String = String.Empty
    Private m_Members As New SmartSenseImageSetMemberCollection()

    Public ReadOnly Property Id As Integer
      Get
        Return m_Id
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return m_Name
      End Get
    End Property

    Public ReadOnly Property Members As SmartSenseImageSetMemberCollection
      Get
        Return m_Members
      End Get
    End Property

    Public Sub New(ByVal id As Integer, ByVal name As String, ByVal members As IEnumerable(Of SmartSenseImageSetMember))
      m_Id = id
      m_Name = name
      ' Members are copied into the set's own collection, so later changes to the passed sequence
      ' do not affect the set.
      m_Members.AddRange(members)
    End Sub

    Public Shared Function ReadFromXmlNode(ByVal node As XmlNode) As SmartSenseImageSet
      Dim idValue As String = XmlTools.GetAttributeValue("id", node, String.Empty)
      Dim nameValue As String = XmlTools.GetAttributeValue("name", node, String.Empty)
      ' Members are read before the id is checked, so a faulty member raises its own error even
      ' when the id is also missing.
      Dim memberCollection As SmartSenseImageSetMemberCollection = SmartSenseImageSetMemberCollection.ReadFromXmlNode(node)

      If String.IsNullOrEmpty(idValue) Then
        Throw New XmlException("Invalid image set definition. A identifier is mandatory")
      End If

      ' CInt accepts numeric text with decimals and rounds halves to even, so "2.5" gives 2.
      ' Non-numeric text throws InvalidCastException rather than XmlException.
      Return New SmartSenseImageSet(CInt(idValue), nameValue, memberCollection)
    End Function

  End Class

  Public Class SmartSenseImageSetCollection
    Inherits List(Of SmartSenseImageSet)

    Public Sub New()
    End Sub

    Public Shared Function ReadFromXmlNode(ByVal node As XmlNode) As SmartSenseImageSetCollection
      Dim result As New SmartSenseImageSetCollection()

      ' The descendant axis matches ImageSet elements at any depth below node, not only direct
      ' children. With no matches, the result is an empty collection.
      For Each imageSetNode As XmlNode In node.SelectNodes("descendant::ImageSet")
        result.Add(SmartSenseImageSet.ReadFromXmlNode(imageSetNode))
      Next

      Return result
    End Function

  End Class

#End Region

#Region "Image set member"

  <ObjectXmlWriter(GetType(SmartSenseImageSetMemberXmlWriter))>
  Public Class SmartSenseImageSetMember
    Implements IWritableObject

    Private m_Value As Integer
    Private m_ImageId As Integer = -1
    Private m_Text As String = String.Empty

    Public ReadOnly Property Value As Integer
      Get
        Return m_Value
      End Get
    End Property

    Public ReadOnly Property ImageId As Integer
      Get
        Return m_ImageId
      End Get
    End Property

    Public ReadOnly Property Text As String
      Get
        Return m_Text
      End Get
    End Property

    Public Sub New(ByVal value As Integer, ByVal imageId As Integer, ByVal text As String)
      m_Value = value
      m_ImageId = imageId
      m_Text = text
    End Sub

    Public Shared Function ReadFromXmlNode(ByVal node As XmlNode) As SmartSenseImageSetMember
      Dim valueText As String = XmlTools.GetAttributeValue("value", node, String.Empty)

      If String.IsNullOrEmpty(valueText) Then
        Throw New XmlException("Invalid image set member definition. A value is mandatory")
      End If

      Dim imageText As String = XmlTools.GetAttributeValue("image", node, String.Empty)

      If String.IsNullOrEmpty(imageText) Then
        Throw New XmlException("Invalid image set member definition. An image identifier is mandatory")
      End If

      Dim memberText As String = XmlTools.GetAttributeValue("text", node, String.Empty)

      ' The text attribute is optional and becomes an empty string when absent; value and image
      ' use the same CInt conversion as the set id.
      Return New SmartSenseImageSetMember(CInt(valueText), CInt(imageText), memberText)
    End Function

  End Class

  Public Class SmartSenseImageSetMemberCollection
    Inherits List(Of SmartSenseImageSetMember)

    Public Sub New()
    End Sub

    Public Shared Function ReadFromXmlNode(ByVal node As XmlNode) As SmartSenseImageSetMemberCollection
      Dim result As New SmartSenseImageSetMemberCollection()

      ' Because the axis is descendant, Member elements nested deeper are also collected. A set
      ' with no members gets an empty collection rather than an error.
      For Each memberNode As XmlNode In node.SelectNodes("descendant::Member")
        result.Add(SmartSenseImageSetMember.ReadFromXmlNode(memberNode))
      Next

      Return result
    End Function

  End Class

#End Region

End Namespace
