' Rebuilds a type's node tree from its XML description by walking the XML with a single cursor,
' m_CurrentNode. GetTypeTreeRootNode rewinds the cursor to the type's element and calls
' GetNextNode. GetNextNode reads the common attributes through GetNextNodeInfo, passes the node
' type to a builder, then moves the cursor to the next sibling. Structure and union builders
' descend into their Nodes/Node children and restore the cursor afterwards. Array builders rebuild
' every element from the array's own element, and reference builders take a whole tree from
' DrfManager. Every builder reads from m_CurrentNode, so the cursor must point at the node's
' element when a builder is called.
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Xml
Imports System.Globalization
Imports System.Xml

Namespace Lon.Drf
''' <summary>
''' Not reentrant: all builders share one cursor, so a single instance must not build two trees at
''' once.
''' </summary>
Friend Class XmlTypeTreeReader

#Region "Private data"
    ''' <summary>
    ''' Type file stored in every NodeInfo; its ProgramId is also used to resolve referenced types.
    ''' </summary>
    Private m_TypeFile As TypeFile

    ''' <summary>
    ''' Element describing the type; each call to GetTypeTreeRootNode restarts from it.
    ''' </summary>
    Private m_TypeNode As XmlNode
    ''' <summary>
    ''' Reading cursor shared by all builders; GetNextNode advances it one sibling per node, and
    ''' nested builders save and restore it around their children.
    ''' </summary>
    Private m_CurrentNode As XmlNode
#End Region

#Region "Constructor"
    Public Sub New(typeFile As XmlTypeFile, node As XmlNode)
        m_TypeFile = typeFile
        m_TypeNode = node
    End Sub
#End Region

#Region "Interface"
    ''' <summary>
    ''' Resetting the cursor first lets the same reader be called again for another type index. Only
    ''' the root receives typeIndex. After its raw values are saved and marked uninitialized, a
    ''' clone of the built tree is returned rather than the tree itself. When the type attribute
    ''' names no handled node type, Nothing is returned.
    ''' </summary>
    Public Function GetTypeTreeRootNode(source As TypeTreeSource, typeIndex As Integer) As TreeNodeBase
        ' Initialization
        m_CurrentNode = m_TypeNode

        ' Returns the main root node
        Dim referenceNode As Boolean
        Dim node As TreeNodeBase = GetNextNode(Nothing, referenceNode)
        If node IsNot Nothing Then
            node.NodeInfo.TypeIndex = typeIndex
            node.RawValueHolder.Save()
            node.RawValueHolder.MarkAsUninitialized()

            node = node.Clone()
        End If

        Return node
    End Function
#End Region

#Region "Tools"
    Private Function GetNextNode(parentNode As TreeNodeBase, ByRef isReferenceNode As Boolean) As TreeNodeBase
        ' Node scope and data type are not explicitly mentionned for inner arrays types. They share the type of the parent array and its scope is related to its dimensions.
        ' We have to correctly initialize the scope and data type of inner node in order to retrieve the correct child node data size (otherwise the GetNextNodeInfo code can't work).
        Dim nodeInfo As NodeInfo = GetNextNodeInfo()
        ' Array elements are built from the array's own XML element, so the size and offset read
        ' from it describe the array, not the element. Here they are replaced by innerType,
        ' innerSize and a position derived from the elements already added.
        If parentNode IsNot Nothing AndAlso parentNode.NodeInfo.Type = NodeType.Array Then
            Dim innerType As NodeType = NodeType.Unknown

            Dim innerTypeValue = XmlTools.GetAttributeValue("innerType", m_CurrentNode)
            If Not String.IsNullOrEmpty(innerTypeValue) Then
                innerType = CType([Enum].Parse(GetType(NodeType), innerTypeValue, True), NodeType)
            End If
            nodeInfo.Type = innerType

            Dim innerSize As Integer = XmlTools.GetAttributeValue("innerSize", m_CurrentNode)
            nodeInfo.Size = innerSize

            ' Update the offset of the node according to the position of the child node in the array
            ' If the first node is created, just apply the same offset as the array (assuming that multiple inner dimensions share the same bytes size)
            If parentNode.HasChildren Then
                ' Example: an array at byte offset 10 with innerSize 2 that already holds 3
                ' elements gives the fourth element offset 10 + 2 * 3 = 16.
                nodeInfo.Offset = parentNode.ByteOffset + (innerSize * parentNode.Nodes.Count)
            Else
                ' The first element starts at the array's own offset.
                nodeInfo.Offset = parentNode.ByteOffset
            End If
        End If

        Dim node As TreeNodeBase
        Select Case nodeInfo.Type
            Case NodeType.Array : node = GetArrayNode(parentNode, nodeInfo)
            Case NodeType.BitField : node = GetBitFieldNode(parentNode, nodeInfo)
            Case NodeType.Enumeration : node = GetEnumerationNode(parentNode, nodeInfo)
            Case NodeType.Struct : node = GetStructureNode(parentNode, nodeInfo)
            Case NodeType.Union : node = GetUnionNode(parentNode, nodeInfo)
            Case NodeType.Float : node = GetFloatNode(parentNode, nodeInfo)
            Case NodeType.DoubleFloat : node = GetDoubleFloatNode(parentNode, nodeInfo)
            Case NodeType.SignedChar, NodeType.UnsignedChar, NodeType.SignedShort, NodeType.UnsignedShort,
                    NodeType.SignedLong, NodeType.UnsignedLong, NodeType.SignedQuad, NodeType.UnsignedQuad : node = GetScalarNode(parentNode, nodeInfo)
            ' Only reference nodes set the ByRef flag and nothing clears it; nested builders pass
            ' Nothing, so their references never reach the caller's flag.
            Case NodeType.Reference : node = GetReferenceNode(parentNode, nodeInfo) : isReferenceNode = True
            ' An unrecognised type yields Nothing, but the cursor still advances below, so that
            ' element is skipped.
            Case Else : node = Nothing
        End Select

        ' Stepping to the next sibling here is what lets the structure and union loops read
        ' consecutive fields without moving the cursor themselves.
        m_CurrentNode = m_CurrentNode.NextSibling

        Return node
    End Function

    ''' <summary>
    ''' Reads the attributes common to all node types; language scopes, language indices and offset
    ''' default to 0 when the attribute is absent.
    ''' </summary>
    Private Function GetNextNodeInfo() As NodeInfo
        Dim nodeInfo As New NodeInfo With {
            .TypeFile = m_TypeFile,
            .LangNameScope = CType(XmlTools.GetAttributeValue("nameScope", m_CurrentNode, CInt(0)), FileScope),
            .LangNameIndex = XmlTools.GetAttributeValue("nameId", m_CurrentNode, CInt(0)),
            .LangCommentScope = CType(XmlTools.GetAttributeValue("commentScope", m_CurrentNode, CInt(0)), FileScope),
            .LangCommentIndex = XmlTools.GetAttributeValue("commentId", m_CurrentNode, CInt(0)),
            .LangUnitScope = CType(XmlTools.GetAttributeValue("unitScope", m_CurrentNode, CInt(0)), FileScope),
            .LangUnitIndex = XmlTools.GetAttributeValue("unitId", m_CurrentNode, CInt(0)),
            .Name = XmlTools.GetAttributeValue("name", m_CurrentNode),
            .Offset = XmlTools.GetAttributeValue("offset", m_CurrentNode, CInt(0)),
            .Size = XmlTools.GetAttributeValue("size", m_CurrentNode)
        }
        ' The type name is parsed case-insensitively; when it is missing or empty, Type keeps the
        ' value a new NodeInfo starts with.
        Dim typeValue = XmlTools.GetAttributeValue("type", m_CurrentNode)
        If Not String.IsNullOrEmpty(typeValue) Then
            nodeInfo.Type = CType([Enum].Parse(GetType(NodeType), typeValue, True), NodeType)
        End If

        Return nodeInfo
    End Function

    Private Function GetArrayNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As ArrayTreeNode
        ' Retrieve the parent array information
        Dim arrayDim As Integer = XmlTools.GetAttributeValue("dim", m_CurrentNode)

        ' Create the array and its children
        Dim arrayNode As New ArrayTreeNode(parentNode, nodeInfo, arrayDim)

        ' The cursor is reset to the array element after each element because GetNextNode moves it
        ' to the next sibling. After the loop it still points at the array, so the outer
        ' GetNextNode steps past it. The loop count is ElementCount of the node built with dim.
        Dim parentNodeNode As XmlNode = m_CurrentNode
        For i As Integer = 0 To arrayNode.ElementCount - 1
            arrayNode.InternalAddNode(GetNextNode(arrayNode, Nothing))
            m_CurrentNode = parentNodeNode
        Next

        Return arrayNode
    End Function

    Private Function GetBitFieldNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As BitFieldTreeNode
        ' Retrieve the bit field information (boundaries are ignored)
        Dim bitFieldBitSize As Integer = XmlTools.GetAttributeValue("bitSize", m_CurrentNode)
        Dim bitFieldBitOffset As Integer = XmlTools.GetAttributeValue("bitOffset", m_CurrentNode)
        Dim signed As Boolean = XmlTools.GetAttributeValue("signed", m_CurrentNode, False)
        Dim minValue As Integer = XmlTools.GetAttributeValue("min", m_CurrentNode)
        Dim maxValue As Integer = XmlTools.GetAttributeValue("max", m_CurrentNode)
        Dim scaleA As Integer = XmlTools.GetAttributeValue("scaleA", m_CurrentNode)
        Dim scaleB As Integer = XmlTools.GetAttributeValue("scaleB", m_CurrentNode)
        Dim scaleC As Integer = XmlTools.GetAttributeValue("scaleC", m_CurrentNode)
        ' Bounds are read as integers and reverse-scaled with the scaleA, scaleB and scaleC
        ' factors. They are then converted back with CInt, which rounds to the nearest integer and
        ' sends halves to the even one.
        minValue = CInt(ScaleInfo.ApplyReverseScaleToValue(minValue, New ScaleInfo(scaleA, scaleB, scaleC)))
        maxValue = CInt(ScaleInfo.ApplyReverseScaleToValue(maxValue, New ScaleInfo(scaleA, scaleB, scaleC)))

        ' Create the bit field
        Dim bitFieldNode As New BitFieldTreeNode(parentNode, nodeInfo, minValue, maxValue, scaleA, scaleB, scaleC, signed, bitFieldBitOffset, bitFieldBitSize)
        ' Every value builder calls AssignMinimumValue only after the node has been given its
        ' bounds.
        bitFieldNode.AssignMinimumValue()

        Return bitFieldNode
    End Function

    Private Function GetEnumerationNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As EnumTreeNode
        ' Retrieve the enumeration information
        Dim enumScope As Integer = XmlTools.GetAttributeValue("enumScope", m_CurrentNode)
        Dim enumIndex As Integer = XmlTools.GetAttributeValue("enumIndex", m_CurrentNode)
        Dim min As Integer = XmlTools.GetAttributeValue("min", m_CurrentNode)
        Dim max As Integer = XmlTools.GetAttributeValue("max", m_CurrentNode)

        ' Create the enumeration
        Dim enumNode As New EnumTreeNode(parentNode, nodeInfo, min, max, CType(enumScope, FileScope), enumIndex)
        enumNode.AssignMinimumValue()

        Return enumNode
    End Function

    Private Function GetStructureNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As StructureTreeNode
        ' Retrieve the parent structure information
        Dim fieldCount As Integer = XmlTools.GetAttributeValue("field", m_CurrentNode)

        ' Create the structure and its children
        Dim structNode As New StructureTreeNode(parentNode, nodeInfo, fieldCount)
        Dim parentNodeNode As XmlNode = m_CurrentNode
        ' Fields are the Node children under the structure's Nodes element. The first one is
        ' selected, and each GetNextNode call steps to the next sibling, reading exactly
        ' FieldCount of them.
        m_CurrentNode = m_CurrentNode.SelectSingleNode("Nodes/Node")
        For i As Integer = 0 To structNode.FieldCount - 1
            structNode.InternalAddNode(GetNextNode(structNode, Nothing))
        Next
        ' Restoring the structure's element lets the caller's GetNextNode advance past the whole
        ' structure rather than from its last field.
        m_CurrentNode = parentNodeNode

        Return structNode
    End Function

    Private Function GetUnionNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As UnionTreeNode
        ' Retrieve the union information
        Dim fieldCount As Integer = XmlTools.GetAttributeValue("field", m_CurrentNode)

        ' Create the union and its children
        Dim unionNode As New UnionTreeNode(parentNode, nodeInfo, fieldCount)
        Dim parentNodeNode As XmlNode = m_CurrentNode
        ' Unions use the same child layout and cursor handling as structures.
        m_CurrentNode = m_CurrentNode.SelectSingleNode("Nodes/Node")
        For i As Integer = 0 To unionNode.FieldCount - 1
            unionNode.InternalAddNode(GetNextNode(unionNode, Nothing))
        Next
        m_CurrentNode = parentNodeNode

        Return unionNode
    End Function

    Private Function GetScalarNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As ScalarTreeNode
        ' Bounds are parsed with the invariant culture, so a dot is the decimal separator whatever
        ' the machine's locale. The reverse-scaled bounds are narrowed with CInt when passed to
        ' the node.
        Dim minValue As Double = Double.Parse(XmlTools.GetAttributeValue("min", m_CurrentNode), NumberFormatInfo.InvariantInfo)
        Dim maxValue As Double = Double.Parse(XmlTools.GetAttributeValue("max", m_CurrentNode), NumberFormatInfo.InvariantInfo)
        Dim scaleA As Integer = XmlTools.GetAttributeValue("scaleA", m_CurrentNode)
        Dim scaleB As Integer = XmlTools.GetAttributeValue("scaleB", m_CurrentNode)
        Dim scaleC As Integer = XmlTools.GetAttributeValue("scaleC", m_CurrentNode)
        minValue = ScaleInfo.ApplyReverseScaleToValue(minValue, New ScaleInfo(scaleA, scaleB, scaleC))
        maxValue = ScaleInfo.ApplyReverseScaleToValue(maxValue, New ScaleInfo(scaleA, scaleB, scaleC))

        Dim scalarNode As New ScalarTreeNode(parentNode, nodeInfo, CInt(minValue), CInt(maxValue), scaleA, scaleB, scaleC)
        scalarNode.AssignMinimumValue()

        Return scalarNode
    End Function

    Private Function GetFloatNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As ScalarTreeNode
        ' Single bounds are widened to Double for the same ScalarTreeNode constructor that double
        ' floats use; no scale factors are read for floating types.
        Dim minValue As Single = Single.Parse(XmlTools.GetAttributeValue("min", m_CurrentNode), NumberFormatInfo.InvariantInfo)
        Dim maxValue As Single = Single.Parse(XmlTools.GetAttributeValue("max", m_CurrentNode), NumberFormatInfo.InvariantInfo)

        Dim floatNode As New ScalarTreeNode(parentNode, nodeInfo, CDbl(minValue), CDbl(maxValue))
        floatNode.AssignMinimumValue()

        Return floatNode
    End Function

    Private Function GetDoubleFloatNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As ScalarTreeNode
        Dim minValue As Double = Double.Parse(XmlTools.GetAttributeValue("min", m_CurrentNode), NumberFormatInfo.InvariantInfo)
        Dim maxValue As Double = Double.Parse(XmlTools.GetAttributeValue("max", m_CurrentNode), NumberFormatInfo.InvariantInfo)

        Dim floatNode As New ScalarTreeNode(parentNode, nodeInfo, minValue, maxValue)
        floatNode.AssignMinimumValue()

        Return floatNode
    End Function

    Private Function GetReferenceNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As TreeNodeBase
        ' Retrieve the reference information
        Dim refTypeScope As Integer = XmlTools.GetAttributeValue("refTypeScope", m_CurrentNode, 0) '0=none
        ' refTypeScope falls back to 0 when absent, while refTypeIndex is read without a default.
        Dim refTypeId As Integer = XmlTools.GetAttributeValue("refTypeIndex", m_CurrentNode)

        ' Create the reference
        Dim node As TreeNodeBase = DrfManager.GetTypeTreeRootNode(CType(refTypeScope, FileScope), m_TypeFile.ProgramId, refTypeId, TypeTreeSource.NetworkVariable)

        ' The referenced tree comes from DrfManager for this type file's program id. It is then
        ' adapted: its NodeInfo is wrapped in a ReferenceNodeInfo and it is attached to the
        ' current parent.
        node.SetNodeInfo(New ReferenceNodeInfo(node.NodeInfo))
        node.SetParent(parentNode)
        node.NodeInfo.Name = nodeInfo.Name
        ' The name and placement come from the reference element. The node's own offset is zeroed
        ' and the reference's offset is applied through ApplyByteOffset, then TypeFile is set back
        ' to this reader's file.
        node.NodeInfo.Offset = 0
        node.ApplyByteOffset(nodeInfo.Offset)
        node.NodeInfo.TypeFile = m_TypeFile

        Return node
    End Function
#End Region

End Class
End Namespace
