' Rebuilds an array from its XML node. The constructor parses the dim attribute and builds one
' read info per element, taken either from comma-separated text entries or from child elements.
' Read then creates the array and fills it in element order.
Imports System.Xml

Namespace Serialization.Xml

  Public Class ArrayObjectReadInfo
    Inherits ObjectReadInfo

    Private Property Dimensions As Long()
    Private Property Context As ArrayContext
    Private Property Elements As New List(Of ObjectReadInfo)

    ''' <summary>
    ''' The dim attribute lists sizes separated by x, so "2x3" gives Dimensions {2, 3}. A node
    ''' without that attribute throws here.
    ''' </summary>
    Public Sub New(ByVal reader As ObjectReader, ByVal node As XmlElement)
      MyBase.New(reader, node)

      ' not very elegant but at the end setting up the context does not require reading so this way it is forced
      Context = New ArrayContext(Type)

      ' retrieve dimensions
      Dimensions = Array.ConvertAll(Of String, Long)(node.Attributes("dim").Value.Split(ArrayContext.ArrayDimensionSeparator), Function(x) CLng(x))

      ' elements present?
      BuildElements(reader, node)
    End Sub

    Private Sub BuildElements(ByVal reader As ObjectReader, ByVal node As XmlElement)
      If node.IsEmpty Then
        ' no values
      ElseIf node.HasChildNodes = False Then
        ' no values (not happening in theory)
      ElseIf node.FirstChild.NodeType = XmlNodeType.Text Then
        ' values defined in text
        For Each value As String In node.InnerText.Split(ArrayContext.ArrayReferenceSeparator)
          ' An empty entry, as the middle one in "1,,3", becomes the reader's empty element. Any
          ' other entry must be a number, and the factory builds a read info from it.
          If String.IsNullOrEmpty(value) Then
            Elements.Add(ObjectReadInfoFactory.CreateObjectReadInfo(reader, reader.EmptyElement))
          Else
            Elements.Add(ObjectReadInfoFactory.CreateObjectReadInfo(CLng(value)))
          End If
        Next
      ElseIf node.FirstChild.NodeType = XmlNodeType.Element Then
        ' values defined in child elements
        Dim currentElement As XmlElement

        For Each currentElement In node.ChildNodes
          Elements.Add(ObjectReadInfoFactory.CreateObjectReadInfo(reader, currentElement, Context))

          currentElement = currentElement.NextSibling
        Next
      End If
    End Sub

    Public Overrides Function Read(ByVal reader As ObjectReader) As Object
      Dim currentPosition(Dimensions.Length - 1) As Integer
      ' Context.ArrayType is used as the element type, and Dimensions gives the length of each
      ' rank.
      Dim targetArray As Array = Array.CreateInstance(Context.ArrayType, Dimensions)

      For i As Integer = 0 To Elements.Count - 1
        Dim position As Integer = i

        ' Turns the flat index into row-major coordinates, with the last rank varying fastest.
        ' With Dimensions {2, 3}, i = 4 gives 4 mod 3 = 1 and 4 \ 3 = 1, then 1 mod 2 = 1, so the
        ' position is [1, 1].
        For dimensionIndex As Integer = Dimensions.Length - 1 To 0 Step -1
          currentPosition(dimensionIndex) = position Mod Dimensions(dimensionIndex)
          position = position \ Dimensions(dimensionIndex)
        Next

        targetArray.SetValue(Elements(i).Read(reader), currentPosition)
      Next

      Return targetArray
    End Function

  End Class

End Namespace
