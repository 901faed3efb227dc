Imports System.Collections.Generic
Imports Braretix.Shared.Runtime
Imports LCADRF32Lib

Namespace Lon.Drf
    ''' <summary>
    '''  This class has to remain internal to prevent the creation of License-Manager dependency... Other classes should access to the functionalities
    '''  of this object through the ILdrfTypeTree interface!
    ''' </summary>
    Friend Class LdrfTypeTreeReader

        Private m_TypeFile As TypeFile
        Private m_TypeFileHandle As Integer
        Private m_ProgramId As ProgramIdInfo
        Private m_TypesManager As LdrfTypes
        Private m_TreeManager As LdrfTypeTree
        ''' <summary>
        ''' Handle to the native type tree being scanned. Every recursive call shares it, so nodes
        ''' are read depth-first in the order the tree is stored.
        ''' </summary>
        Private m_TypeTreePtr As Integer

        ''' <summary>
        ''' Create a new instance of LdrfTypeTreeReader
        ''' </summary>
        ''' <param name="typeFile"></param>
        ''' <param name="programId"></param>
        Public Sub New(typeFile As LdrfTypeFile, programId As ProgramIdInfo)
            m_TypeFile = typeFile
            m_TypeFileHandle = typeFile.Handle
            m_ProgramId = programId
            m_TypesManager = New LdrfTypesClass()
            m_TreeManager = New LdrfTypeTreeClass()
        End Sub

        ''' <summary>
        ''' Returns a tree of nodes describing the type identified by its index. If there are reference nodes
        ''' in the tree, sub-trees of the pointed types are injected in the corresponding sub-tree.
        ''' </summary>
        ''' <param name="source"></param>
        ''' <param name="typeIndex"></param>
        ''' <returns></returns>
        ''' <remarks>DOESN'T CORRECTLY HANDLE SELF-REFERENCING TYPES -> RECUSRION YIELDS A STACK OVERFLOW EXCEPTION ABORT!</remarks>
        Public Function GetTypeTreeRootNode(source As TypeTreeSource, typeIndex As Integer) As TreeNodeBase
            Dim unused0 As Boolean
            Dim rootNode As TreeNodeBase
            Dim rootType As Integer
            Dim unused1 As Integer

            ' Increment the reference count of this type.
            Try
                ' Configuration property types and network variable types are fetched through
                ' separate calls. Both fill m_TypeTreePtr, which every read below depends on.
                If source = TypeTreeSource.ConfigurationProperty Then
                    m_TypesManager.GetCPT(m_TypeFileHandle, typeIndex, m_TypeTreePtr, 0, "0", "0", "0")
                Else
                    m_TypesManager.GetNVT(m_TypeFileHandle, typeIndex, m_TypeTreePtr)
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            Try
                ' Then retrieve the tree type
                Try
                    ' The scan must run before GetNextNode, which reads the tree through the same
                    ' pointer.
                    m_TreeManager.ScanTypeTree(m_TypeTreePtr, rootType, unused1)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try

                ' Nothing as parent makes this the root. The recursion reads the whole tree before the
                ' handle is freed below.
                rootNode = GetNextNode(Nothing, unused0)
            Finally
                ' Release the reference to this type.
                Try
                    ' Freed only after the recursive read has finished, because every child node is
                    ' read through this pointer.
                    m_TreeManager.FreeTypeTree(m_TypeTreePtr)
                Catch ex As Exception
                End Try
            End Try

            ' The root is Nothing when the first node's name ends with "~" or its type is not one
            ' handled by GetNextNode.
            If rootNode IsNot Nothing Then
                ' Only the root receives the type index; child nodes keep what the type file gave
                ' them.
                rootNode.NodeInfo.TypeIndex = typeIndex

                ' Trick to force a release of the PersistentInfo from the internal pool of AlarmDefinitionInfo (unactive alarm definitions are removed from memory...).
                rootNode.RawValueHolder.Save()
                rootNode.RawValueHolder.MarkAsUninitialized()

                ' Retrieve a clone of the tree root node: we don't want to hold a reference to an instance that may be release by the licence manager!
                rootNode = rootNode.Clone()
            End If

            Return rootNode
        End Function

        ''' <summary>
        ''' Returns the next node by parsing the type file.
        ''' </summary>
        ''' <param name="parentNode">The parent node the new node will be attached to.</param>
        ''' <param name="isReferenceNode">Sets to true for reference nodes.</param>
        ''' <returns></returns>
        Private Function GetNextNode(parentNode As TreeNodeBase, ByRef isReferenceNode As Boolean) As TreeNodeBase
            Dim nodeInfo As NodeInfo
            Dim node As TreeNodeBase

            nodeInfo = GetNextNodeInfo()
            ' A name ending with "~" produces no node, and the caller receives Nothing.
            If nodeInfo.Name.EndsWith("~") Then
                Return Nothing
            End If

            ' Types not listed below produce Nothing.
            Select Case nodeInfo.Type
                Case NodeType.Array
                    node = GetArrayNode(parentNode, nodeInfo)

                Case NodeType.BitField
                    node = GetBitFieldNode(parentNode, nodeInfo)

                Case NodeType.Enumeration
                    node = GetEnumerationNode(parentNode, nodeInfo)

                Case NodeType.Struct
                    node = GetStructureNode(parentNode, nodeInfo)

                Case NodeType.Union
                    node = GetUnionNode(parentNode, nodeInfo)

                Case NodeType.Float
                    node = GetFloatNode(parentNode, nodeInfo)

                Case NodeType.DoubleFloat
                    node = GetDoubleFloatNode(parentNode, nodeInfo)

                Case NodeType.SignedChar, NodeType.UnsignedChar, NodeType.SignedShort, NodeType.UnsignedShort, _
                     NodeType.SignedLong, NodeType.UnsignedLong, NodeType.SignedQuad, NodeType.UnsignedQuad
                    node = GetScalarNode(parentNode, nodeInfo)

                Case NodeType.Reference
                    node = GetReferenceNode(parentNode, nodeInfo)
                    isReferenceNode = True

                Case Else
                    node = Nothing

            End Select

            Return node
        End Function

        ''' <summary>
        ''' Returns the detailed information of the next node in the type file.
        ''' </summary>
        ''' <returns></returns>
        Private Function GetNextNodeInfo() As NodeInfo
            Dim nodeInfo As NodeInfo
            Dim name As String
            Dim offset As Integer
            Dim size As Integer
            Dim type As NodeType
            Dim langNameIdx As Integer
            Dim langNameScope As Integer
            Dim langCommentIdx As Integer
            Dim langCommentScope As Integer
            Dim langUnitIdx As Integer
            Dim langUnitScope As Integer

            name = String.Empty
            Try
                ' WARNING : TYPETREE = 0 MEANS THAT THERE IS STILL SOME TYPETREE NODES TO READ.
                ' Therefore, we wait for ReadTypeTreeNode(0...) to provide and empty node name
                ' to stop reading the typetree.

                ' First of all, retrieve the info of the next typetree node. 
                m_TreeManager.ReadTypeTreeNode(m_TypeTreePtr, type, offset, size, name, langNameScope, _
                    langNameIdx, langCommentScope, langCommentIdx, langUnitScope, langUnitIdx)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            ' Only the scope and index of the translated name, comment and unit are stored; the
            ' text itself is not read here.
            nodeInfo = New NodeInfo()
            nodeInfo.TypeFile = m_TypeFile
            nodeInfo.LangNameScope = langNameScope
            nodeInfo.LangNameIndex = langNameIdx
            nodeInfo.LangCommentScope = langCommentScope
            nodeInfo.LangCommentIndex = langCommentIdx
            nodeInfo.LangUnitScope = langUnitScope
            nodeInfo.LangUnitIndex = langUnitIdx
            ' WARNING: version 5.61 of the DRF (Codra) BUG: the node name is suffixed 
            ' with ArrayIndex between brackets.
            Dim l As Integer = name.IndexOf("[")
            ' Everything from the first "[" is dropped, e.g. "Output[3]" becomes "Output". A name
            ' without a bracket is kept as is.
            If l <> -1 Then
                name = name.Remove(l)
            End If
            nodeInfo.Name = name
            nodeInfo.Offset = offset
            nodeInfo.Size = size
            nodeInfo.Type = type

            Return nodeInfo
        End Function

        ''' <summary>
        ''' Returns a node describing an array.
        ''' </summary>
        ''' <param name="parentNode"></param>
        ''' <param name="nodeInfo"></param>
        ''' <returns></returns>
        Private Function GetArrayNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As ArrayTreeNode
            Dim node As ArrayTreeNode
            Dim elementCount As Integer

            Try
                m_TreeManager.GetArrayDetails(m_TypeTreePtr, 1, elementCount)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            ' The elements follow the array header in the tree, one node per element. An element
            ' count of 0 adds no children.
            node = New ArrayTreeNode(parentNode, nodeInfo, elementCount)

            For i As Integer = 0 To node.ElementCount - 1
                node.InternalAddNode(GetNextNode(node, False))
            Next

            Return node
        End Function

        ''' <summary>
        ''' Returns a node describing a bitfield.
        ''' </summary>
        ''' <param name="parentNode"></param>
        ''' <param name="nodeInfo"></param>
        ''' <returns></returns>
        Private Function GetBitFieldNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As BitFieldTreeNode
            Dim node As BitFieldTreeNode
            Dim bitsIntType As Integer
            Dim enumIndex As Integer
            Dim maximum As Integer
            Dim minimum As Integer
            Dim bitCount As Integer
            Dim bitOffset As Integer
            Dim enumType As Integer
            Dim sign As Integer

            Try
                m_TreeManager.GetBitfieldDetails(m_TypeTreePtr, bitsIntType, enumIndex, sign, minimum, _
                    maximum, bitCount, bitOffset, enumType)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            ' By convention, minimum and maximum are set to 0 whenever signess is mixed. So, in such a case,
            ' minimum = 0 and maximum = (2^bitCount)-1!

            ' Create a new instance of BitFieldTreeNode.
            node = New BitFieldTreeNode(parentNode, nodeInfo, minimum, maximum, 1, 0, 0, sign <> 0, bitOffset, bitCount)
            ' Every leaf builder here starts the node at its minimum value.
            node.AssignMinimumValue()

            Return node
        End Function

        ''' <summary>
        ''' Returns a node describing an enumeration value.
        ''' </summary>
        ''' <param name="parentNode"></param>
        ''' <param name="nodeInfo"></param>
        ''' <returns></returns>
        Private Function GetEnumerationNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As EnumTreeNode
            Dim node As EnumTreeNode
            Dim index As Integer
            Dim minimum As Integer
            Dim maximum As Integer
            Dim enumType As Integer

            Try
                m_TreeManager.GetEnumDetails(m_TypeTreePtr, enumType, index, minimum, maximum)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            ' The enumeration type reported by the library is taken as a FileScope value.
            node = New EnumTreeNode(parentNode, nodeInfo, minimum, maximum, CType(enumType, FileScope), index)
            node.AssignMinimumValue()

            Return node
        End Function

        ''' <summary>
        ''' Returns a node describing a structure.
        ''' </summary>
        ''' <param name="parentNode"></param>
        ''' <param name="nodeInfo"></param>
        ''' <returns></returns>
        Private Function GetStructureNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As StructureTreeNode
            Dim node As StructureTreeNode
            Dim fieldsCount As Integer

            Try
                m_TreeManager.GetStructUnionDetails(m_TypeTreePtr, fieldsCount)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            node = New StructureTreeNode(parentNode, nodeInfo, fieldsCount)

            ' Fields follow the structure header, one GetNextNode call per field, so nested types
            ' are consumed depth-first before the next field.
            For n As Integer = 0 To node.FieldCount - 1
                node.InternalAddNode(GetNextNode(node, False))
            Next

            Return node

        End Function

        ''' <summary>
        ''' Returns a node describing an union.
        ''' </summary>
        ''' <param name="parentNode"></param>
        ''' <param name="nodeInfo"></param>
        ''' <returns></returns>
        Private Function GetUnionNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As UnionTreeNode
            Dim node As UnionTreeNode
            Dim fieldsCount As Integer

            Try
                ' Structures and unions share GetStructUnionDetails. Unions read their fields the
                ' same way as structures.
                m_TreeManager.GetStructUnionDetails(m_TypeTreePtr, fieldsCount)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            node = New UnionTreeNode(parentNode, nodeInfo, fieldsCount)

            For n As Integer = 0 To node.FieldCount - 1
                node.InternalAddNode(GetNextNode(node, False))
            Next

            Return node

        End Function

        ''' <summary>
        ''' Returns a scalar node
        ''' </summary>
        ''' <param name="parentNode"></param>
        ''' <param name="nodeInfo"></param>
        ''' <returns></returns>
        Private Function GetScalarNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As ScalarTreeNode
            Dim node As ScalarTreeNode
            Dim unitType As Integer
            Dim factor As Integer
            Dim divisor As Integer
            Dim offset As Integer
            Dim negate As Integer

            Try
                m_TreeManager.GetScalarDetails(m_TypeTreePtr, unitType, factor, divisor, offset, negate)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try


            ' Unit type, factor, divisor, offset and negate are passed to ScalarTreeNode
            ' unchanged.
            node = New ScalarTreeNode(parentNode, nodeInfo, unitType, factor, divisor, offset, negate)
            node.AssignMinimumValue()

            Return node
        End Function

        ''' <summary>
        ''' Returns a scalar node describing 32-bit float point value.
        ''' </summary>
        ''' <param name="parentNode"></param>
        ''' <param name="nodeInfo"></param>
        ''' <returns></returns>
        Private Function GetFloatNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As ScalarTreeNode
            Dim node As ScalarTreeNode
            Dim minimum As Single
            Dim maximum As Single

            Try
                m_TreeManager.GetFloatDetails(m_TypeTreePtr, minimum, maximum)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            node = New ScalarTreeNode(parentNode, nodeInfo, minimum, maximum)
            node.AssignMinimumValue()

            Return node
        End Function

        ''' <summary>
        ''' Returns a scalar node describing 64-bit floating-point value.
        ''' </summary>
        ''' <param name="parentNode"></param>
        ''' <param name="nodeInfo"></param>
        ''' <returns></returns>
        Private Function GetDoubleFloatNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As ScalarTreeNode
            Dim node As ScalarTreeNode
            Dim minimum As Double
            Dim maximum As Double

            Try
                ' Double-float details come from a separate library object created per call, but
                ' it reads the same m_TypeTreePtr.
                Dim manager As New LdrfMiscFns1Class()
                manager.GetDoubleFloatDetails(m_TypeTreePtr, minimum, maximum)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            node = New ScalarTreeNode(parentNode, nodeInfo, minimum, maximum)
            node.AssignMinimumValue()

            Return node
        End Function

        ''' <summary>
        ''' Replaces a reference node with the full tree of the referenced type, which may live in
        ''' another file scope. The referenced tree is always requested as a network variable type,
        ''' whatever the source of the outer tree.
        ''' </summary>
        Private Function GetReferenceNode(parentNode As TreeNodeBase, nodeInfo As NodeInfo) As TreeNodeBase
            Dim refRootNode As TreeNodeBase
            Dim refType As Integer
            Dim refFilescope As Integer

            m_TreeManager.GetReferenceDetails(m_TypeTreePtr, refFilescope, refType)
            Dim refFileScopeTyped As FileScope = CType(refFilescope, FileScope)
            refRootNode = DrfManager.GetTypeTreeRootNode(refFileScopeTyped, m_ProgramId, refType, TypeTreeSource.NetworkVariable)
            ' The wrapped info keeps the referenced type's details, while the name, parent and
            ' type file set below take the outer tree's values.
            refRootNode.SetNodeInfo(New ReferenceNodeInfo(refRootNode.NodeInfo))
            refRootNode.SetParent(parentNode)
            refRootNode.NodeInfo.Name = nodeInfo.Name
            ' The root offset is zeroed, then the reference's offset is applied to the subtree, so
            ' it sits where the reference was in the outer type.
            refRootNode.NodeInfo.Offset = 0
            refRootNode.ApplyByteOffset(nodeInfo.Offset)
            refRootNode.NodeInfo.TypeFile = m_TypeFile
            Return refRootNode
        End Function
    End Class
End Namespace
