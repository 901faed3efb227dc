' Stand-in for the LonMark LCADRF32 COM library (LCADRF32Lib), which reads binary LonMark resource (DRF)
' type files and can't be had here. It answers type trees from the project's XML DRF type files instead
' (the DrfSet files of 028's XmlCatalog: NVTs/Type and CPTs/Type elements, Nodes/Node children, Enums/Enum):
' OpenTypeFile gives the file handle that GetNVT/GetCPT take; the tree is then read node by node,
' depth first, each array element read as a node of its own. A resource file (.typ, .fpt) given to it holds
' that XML, its root carrying the scope and programId (the program ID template) of its set.
Imports System.Globalization
Imports System.Xml.Linq

Namespace LCADRF32Lib

    ''' <summary>
    ''' Two shared registries, each guarded by SyncLock, hold open files and open type trees. File
    ''' handles count up from 1 in opening order, and CloseFile leaves a Nothing entry that Root
    ''' then rejects. GetNVT and GetCPT flatten the type into a node list and return a tree handle.
    ''' In that list a non-element Array node is followed by one node per element, each reusing the
    ''' array's XML with innerType and innerSize: with dim 3, innerSize 2 and offset 4, the elements
    ''' sit at offsets 4, 6 and 8. A Struct or Union node is followed by its fields, depth first.
    ''' ScanTypeTree rewinds the tree, and each ReadTypeTreeNode advances one node. The Get…Details
    ''' calls read the node last returned, or the root before the first read, and FreeTypeTree drops
    ''' the tree.
    ''' </summary>
    Public Interface LdrfTypes
        Sub GetNVT(fileHandle As Integer, typeIndex As Integer, ByRef typeTree As Integer)
        Sub GetCPT(fileHandle As Integer, typeIndex As Integer, ByRef typeTree As Integer, flags As Integer, minimum As String, maximum As String, defaultValue As String)
    End Interface

    Public Class LdrfTypesClass
        Implements LdrfTypes

        Private Shared ReadOnly s_Files As New Dictionary(Of Integer, XElement)

        ''' <summary>Opens an XML DRF type file and returns its handle.</summary>
        Public Shared Function OpenTypeFile(path As String) As Integer
            SyncLock s_Files
                s_Files.Add(s_Files.Count + 1, XDocument.Load(path).Root)
                Return s_Files.Count
            End SyncLock
        End Function

        Public Sub GetNVT(fileHandle As Integer, typeIndex As Integer, ByRef typeTree As Integer) Implements LdrfTypes.GetNVT
            typeTree = LdrfTypeTreeClass.Open(FindType(fileHandle, "NVTs", typeIndex))
        End Sub

        Public Sub GetCPT(fileHandle As Integer, typeIndex As Integer, ByRef typeTree As Integer, flags As Integer, minimum As String, maximum As String, defaultValue As String) Implements LdrfTypes.GetCPT
            typeTree = LdrfTypeTreeClass.Open(FindType(fileHandle, "CPTs", typeIndex))
        End Sub

        ''' <summary>Closes a file opened by <see cref="OpenTypeFile"/>.</summary>
        Public Shared Sub CloseFile(fileHandle As Integer)
            SyncLock s_Files
                s_Files(fileHandle) = Nothing
            End SyncLock
        End Sub

        ''' <summary>The indexes of the NVTs (or CPTs) of a type file, in file order.</summary>
        Public Function GetTypeIndexes(fileHandle As Integer, cpts As Boolean) As Integer()
            Return Root(fileHandle).Descendants(If(cpts, "CPTs", "NVTs")).Elements("Type").Select(Function(x) CInt(x.Attribute("id"))).ToArray()
        End Function

        ''' <summary>The index of the NVT (or CPT) of that name, 0 when there is none.</summary>
        Public Function GetTypeIndex(fileHandle As Integer, cpts As Boolean, name As String) As Integer
            Dim type As XElement = Root(fileHandle).Descendants(If(cpts, "CPTs", "NVTs")).Elements("Type").FirstOrDefault(Function(x) CStr(x.Attribute("name")) = name)
            Return If(type Is Nothing, 0, CInt(type.Attribute("id")))
        End Function

        ''' <summary>The enumerations of a type file: index to name.</summary>
        Public Function GetEnums(fileHandle As Integer) As Dictionary(Of Integer, String)
            Return Root(fileHandle).Descendants("Enums").Elements("Enum").ToDictionary(Function(x) CInt(x.Attribute("id")), Function(x) CStr(x.Attribute("name")))
        End Function

        ''' <summary>The members of an enumeration: value to name.</summary>
        Public Function GetEnumMembers(fileHandle As Integer, enumIndex As Integer) As Dictionary(Of Integer, String)
            Dim result As New Dictionary(Of Integer, String)
            For Each enumElement As XElement In Root(fileHandle).Descendants("Enums").Elements("Enum").Where(Function(x) CInt(x.Attribute("id")) = enumIndex)
                For Each member As XElement In enumElement.Descendants("Member")
                    result(CInt(member.Value)) = CStr(member.Attribute("name"))
                Next
            Next
            Return result
        End Function

        Friend Shared Function Root(fileHandle As Integer) As XElement
            Dim file As XElement = Nothing
            SyncLock s_Files
                If Not s_Files.TryGetValue(fileHandle, file) OrElse file Is Nothing Then Throw New ArgumentException("Unknown DRF file handle " & fileHandle & ".")
            End SyncLock
            Return file
        End Function

        Private Shared Function FindType(fileHandle As Integer, group As String, typeIndex As Integer) As XElement
            For Each type As XElement In Root(fileHandle).Descendants(group).Elements("Type")
                If CInt(type.Attribute("id")) = typeIndex Then Return type
            Next
            Throw New ArgumentException("No type " & typeIndex & " in " & group & ".")
        End Function
    End Class

    Public Interface LdrfTypeTree
        Sub ScanTypeTree(typeTree As Integer, ByRef rootType As Integer, ByRef nodeCount As Integer)
        Sub FreeTypeTree(typeTree As Integer)
        Sub ReadTypeTreeNode(typeTree As Integer, ByRef type As Integer, ByRef offset As Integer, ByRef size As Integer, ByRef name As String, ByRef langNameScope As Integer, ByRef langNameIndex As Integer, ByRef langCommentScope As Integer, ByRef langCommentIndex As Integer, ByRef langUnitScope As Integer, ByRef langUnitIndex As Integer)
        Sub GetArrayDetails(typeTree As Integer, dimension As Integer, ByRef elementCount As Integer)
        Sub GetBitfieldDetails(typeTree As Integer, ByRef bitsIntType As Integer, ByRef enumIndex As Integer, ByRef sign As Integer, ByRef minimum As Integer, ByRef maximum As Integer, ByRef bitCount As Integer, ByRef bitOffset As Integer, ByRef enumType As Integer)
        Sub GetEnumDetails(typeTree As Integer, ByRef enumType As Integer, ByRef index As Integer, ByRef minimum As Integer, ByRef maximum As Integer)
        Sub GetStructUnionDetails(typeTree As Integer, ByRef fieldCount As Integer)
        Sub GetScalarDetails(typeTree As Integer, ByRef minimum As Integer, ByRef maximum As Integer, ByRef scaleA As Integer, ByRef scaleB As Integer, ByRef scaleC As Integer)
        Sub GetFloatDetails(typeTree As Integer, ByRef minimum As Single, ByRef maximum As Single)
        Sub GetReferenceDetails(typeTree As Integer, ByRef fileScope As Integer, ByRef type As Integer)
    End Interface

    Public Class LdrfTypeTreeClass
        Implements LdrfTypeTree

        ''' <summary>Node type numbers, in the order of 028's Lon.Drf.NodeType.</summary>
        Private Shared ReadOnly s_NodeTypes As String() = {"Unknown", "Null", "SignedChar", "UnsignedChar", "SignedShort", "UnsignedShort", "SignedLong", "UnsignedLong", "SignedQuad", "UnsignedQuad", "S24", "Float", "DoubleFloat", "Enumeration", "BitField", "Array", "Struct", "Union", "Reference"}

        Private Class TreeNode
            Public Element As XElement
            Public Type As String
            Public Size As Integer
            Public Offset As Integer
        End Class

        Private Class Tree
            Public Nodes As New List(Of TreeNode)
            Public Position As Integer = -1
        End Class

        Private Shared ReadOnly s_Trees As New Dictionary(Of Integer, Tree)
        Private Shared s_NextTree As Integer

        Friend Shared Function Open(type As XElement) As Integer
            Dim tree As New Tree
            Flatten(type, Attribute(type, "type"), Number(type, "size"), Number(type, "offset"), False, tree.Nodes)
            SyncLock s_Trees
                s_NextTree += 1
                s_Trees.Add(s_NextTree, tree)
                Return s_NextTree
            End SyncLock
        End Function

        Private Shared Sub Flatten(element As XElement, type As String, size As Integer, offset As Integer, isArrayElement As Boolean, nodes As List(Of TreeNode))
            nodes.Add(New TreeNode With {.Element = element, .Type = type, .Size = size, .Offset = offset})
            If String.Equals(type, "Array", StringComparison.OrdinalIgnoreCase) AndAlso Not isArrayElement Then
                Dim innerSize As Integer = Number(element, "innerSize")
                For i As Integer = 0 To Number(element, "dim") - 1
                    Flatten(element, Attribute(element, "innerType"), innerSize, offset + innerSize * i, True, nodes)
                Next
            ElseIf String.Equals(type, "Struct", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(type, "Union", StringComparison.OrdinalIgnoreCase) Then
                Dim fields As XElement = element.Element("Nodes")
                If fields IsNot Nothing Then
                    For Each field As XElement In fields.Elements("Node")
                        Flatten(field, Attribute(field, "type"), Number(field, "size"), Number(field, "offset"), False, nodes)
                    Next
                End If
            End If
        End Sub

        Private Shared Function Current(typeTree As Integer) As TreeNode
            SyncLock s_Trees
                Dim tree As Tree = s_Trees(typeTree)
                Return tree.Nodes(Math.Max(0, tree.Position))
            End SyncLock
        End Function

        Private Shared Function Attribute(element As XElement, name As String) As String
            Dim value As XAttribute = element.Attribute(name)
            Return If(value Is Nothing, String.Empty, value.Value)
        End Function

        Private Shared Function Number(element As XElement, name As String) As Integer
            Dim value As String = Attribute(element, name)
            Return If(value = String.Empty, 0, CInt(Double.Parse(value, CultureInfo.InvariantCulture)))
        End Function

        Friend Shared Function Real(element As XElement, name As String) As Double
            Dim value As String = Attribute(element, name)
            Return If(value = String.Empty, 0, Double.Parse(value, CultureInfo.InvariantCulture))
        End Function

        Friend Shared Function CurrentElement(typeTree As Integer) As XElement
            Return Current(typeTree).Element
        End Function

        Public Sub ScanTypeTree(typeTree As Integer, ByRef rootType As Integer, ByRef nodeCount As Integer) Implements LdrfTypeTree.ScanTypeTree
            SyncLock s_Trees
                Dim tree As Tree = s_Trees(typeTree)
                tree.Position = -1
                rootType = Array.FindIndex(s_NodeTypes, Function(x) String.Equals(x, tree.Nodes(0).Type, StringComparison.OrdinalIgnoreCase))
                nodeCount = tree.Nodes.Count
            End SyncLock
        End Sub

        Public Sub FreeTypeTree(typeTree As Integer) Implements LdrfTypeTree.FreeTypeTree
            SyncLock s_Trees
                s_Trees.Remove(typeTree)
            End SyncLock
        End Sub

        ''' <summary>Moves to the next node; past the last node the name comes back empty.</summary>
        Public Sub ReadTypeTreeNode(typeTree As Integer, ByRef type As Integer, ByRef offset As Integer, ByRef size As Integer, ByRef name As String, ByRef langNameScope As Integer, ByRef langNameIndex As Integer, ByRef langCommentScope As Integer, ByRef langCommentIndex As Integer, ByRef langUnitScope As Integer, ByRef langUnitIndex As Integer) Implements LdrfTypeTree.ReadTypeTreeNode
            Dim node As TreeNode
            SyncLock s_Trees
                Dim tree As Tree = s_Trees(typeTree)
                tree.Position += 1
                If tree.Position >= tree.Nodes.Count Then
                    type = 0 : offset = 0 : size = 0 : name = String.Empty
                    Return
                End If
                node = tree.Nodes(tree.Position)
            End SyncLock
            type = Math.Max(0, Array.FindIndex(s_NodeTypes, Function(x) String.Equals(x, node.Type, StringComparison.OrdinalIgnoreCase)))
            offset = node.Offset
            size = node.Size
            name = Attribute(node.Element, "name")
            langNameScope = Number(node.Element, "nameScope")
            langNameIndex = Number(node.Element, "nameId")
            langCommentScope = Number(node.Element, "commentScope")
            langCommentIndex = Number(node.Element, "commentId")
            langUnitScope = Number(node.Element, "unitScope")
            langUnitIndex = Number(node.Element, "unitId")
        End Sub

        Public Sub GetArrayDetails(typeTree As Integer, dimension As Integer, ByRef elementCount As Integer) Implements LdrfTypeTree.GetArrayDetails
            elementCount = Number(Current(typeTree).Element, "dim")
        End Sub

        Public Sub GetBitfieldDetails(typeTree As Integer, ByRef bitsIntType As Integer, ByRef enumIndex As Integer, ByRef sign As Integer, ByRef minimum As Integer, ByRef maximum As Integer, ByRef bitCount As Integer, ByRef bitOffset As Integer, ByRef enumType As Integer) Implements LdrfTypeTree.GetBitfieldDetails
            Dim element As XElement = Current(typeTree).Element
            bitsIntType = 0
            enumIndex = Number(element, "enumIndex")
            enumType = Number(element, "enumScope")
            sign = If(Attribute(element, "signed") = "true", 1, 0)
            minimum = Number(element, "min")
            maximum = Number(element, "max")
            bitCount = Number(element, "bitSize")
            bitOffset = Number(element, "bitOffset")
        End Sub

        Public Sub GetEnumDetails(typeTree As Integer, ByRef enumType As Integer, ByRef index As Integer, ByRef minimum As Integer, ByRef maximum As Integer) Implements LdrfTypeTree.GetEnumDetails
            Dim element As XElement = Current(typeTree).Element
            enumType = Number(element, "enumScope")
            index = Number(element, "enumIndex")
            minimum = Number(element, "min")
            maximum = Number(element, "max")
        End Sub

        Public Sub GetStructUnionDetails(typeTree As Integer, ByRef fieldCount As Integer) Implements LdrfTypeTree.GetStructUnionDetails
            fieldCount = Number(Current(typeTree).Element, "field")
        End Sub

        ''' <summary>
        ''' Hands back the raw (unscaled) limits and the LonMark scaling (value = scaleA * 10^scaleB * (raw + scaleC)),
        ''' in the order 028's ScalarTreeNode takes them; the XML holds the limits scaled.
        ''' </summary>
        Public Sub GetScalarDetails(typeTree As Integer, ByRef minimum As Integer, ByRef maximum As Integer, ByRef scaleA As Integer, ByRef scaleB As Integer, ByRef scaleC As Integer) Implements LdrfTypeTree.GetScalarDetails
            Dim element As XElement = Current(typeTree).Element
            scaleA = If(element.Attribute("scaleA") Is Nothing, 1, Number(element, "scaleA"))
            scaleB = Number(element, "scaleB")
            scaleC = Number(element, "scaleC")
            minimum = CInt(Math.Round(Real(element, "min") / (scaleA * 10 ^ scaleB) - scaleC))
            maximum = CInt(Math.Round(Real(element, "max") / (scaleA * 10 ^ scaleB) - scaleC))
        End Sub

        Public Sub GetFloatDetails(typeTree As Integer, ByRef minimum As Single, ByRef maximum As Single) Implements LdrfTypeTree.GetFloatDetails
            Dim element As XElement = Current(typeTree).Element
            minimum = CSng(Real(element, "min"))
            maximum = CSng(Real(element, "max"))
        End Sub

        Public Sub GetReferenceDetails(typeTree As Integer, ByRef fileScope As Integer, ByRef type As Integer) Implements LdrfTypeTree.GetReferenceDetails
            Dim element As XElement = Current(typeTree).Element
            fileScope = Number(element, "refTypeScope")
            type = Number(element, "refTypeIndex")
        End Sub
    End Class

    Public Class LdrfMiscFns1Class
        Public Sub GetDoubleFloatDetails(typeTree As Integer, ByRef minimum As Double, ByRef maximum As Double)
            Dim element As XElement = LdrfTypeTreeClass.CurrentElement(typeTree)
            minimum = LdrfTypeTreeClass.Real(element, "min")
            maximum = LdrfTypeTreeClass.Real(element, "max")
        End Sub
    End Class

End Namespace
