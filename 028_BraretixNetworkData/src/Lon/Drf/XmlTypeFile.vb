' Serves DRF type definitions from the XML node of one catalog entry. The constructor keeps the
' node and calls BuildIndex, which fills three indexes (NVT types, CPT types and enumerations).
' Each index maps an id-and-name key to its XML element. Type-tree requests resolve through these
' indexes and hand the matching element to an XmlTypeTreeReader. Enumeration queries read the
' member elements of the indexed Enum node. Every lookup depends on BuildIndex having added all
' three indexes during construction.
Imports System.Collections.Generic
Imports System.Xml
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml

Namespace Lon.Drf
    ''' <summary>
    ''' Wrapper for a XML DRF type file contained in a Xml DRF catalog.
    ''' </summary>
    ''' <remarks></remarks>
    Class XmlTypeFile
        Inherits TypeFile


#Region "Private members"
        ''' <summary>
        ''' Keys of m_Indexes. Callers that pass a TypeTreeSource straight to Indexes reach the
        ''' intended index only where its integer value equals one of these constants.
        ''' </summary>
        Private Const NVTsIndex As Integer = 1
        Private Const CPTsIndex As Integer = 0
        Private Const EnumsIndex As Integer = 2

        Private m_Content As XmlNode
        Private m_Indexes As New Dictionary(Of Integer, XmlFileIndex)

#End Region

#Region "Properties"

        Public Shadows ReadOnly Property Catalog As XmlCatalog
            Get
                Return DirectCast(MyBase.Catalog, XmlCatalog)
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                ' Builds the name from the catalog entry registered under FilePath plus ".typ";
                ' for example, an entry named "Node" gives "Node.typ".
                Return String.Format("{0}.typ", Catalog(FilePath).Name)
            End Get
        End Property

        ''' <summary>
        ''' The Dictionary indexer throws KeyNotFoundException for any constant that BuildIndex did
        ''' not add.
        ''' </summary>
        Protected Default ReadOnly Property Indexes(ByVal sourceConstant As Integer) As XmlFileIndex
            Get
                Return m_Indexes(sourceConstant)
            End Get
        End Property


#End Region

#Region "Construction"

        ''' <summary>
        ''' Creates a new instance of <see cref="XmlTypeFile"/>.
        ''' </summary>
        ''' <param name="filePath"></param>
        ''' <param name="fileScope"></param>
        ''' <param name="programId"></param>
        ''' <param name="owner"></param>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Friend Sub New(filePath As String, fileScope As FileScope, programId As ProgramIdInfo, owner As XmlCatalog, node As XmlNode)
            MyBase.New(filePath, fileScope, programId, owner)
            m_Content = node
            BuildIndex()
        End Sub

        ''' <summary>
        ''' Each of the three loops reads the name and id attributes of every matching element and
        ''' keys the element by both.
        ''' </summary>
        Private Sub BuildIndex()
            Dim nvtIndex As New XmlFileIndex
            Dim name As String
            For Each typeNode As XmlNode In m_Content.SelectNodes("NVTs/Type")
                name = XmlTools.GetAttributeValue("name", typeNode)
                ' CInt raises an exception when the id attribute is not numeric, and that
                ' exception aborts the constructor.
                Dim index As Integer = CInt(XmlTools.GetAttributeValue("id", typeNode))
                nvtIndex.Add(New XmlFileIndexKey(index, name), typeNode)
            Next
            m_Indexes.Add(NVTsIndex, nvtIndex)

            Dim cptIndex As New XmlFileIndex
            Dim cName As String
            For Each typeNode As XmlNode In m_Content.SelectNodes("CPTs/Type")
                cName = XmlTools.GetAttributeValue("name", typeNode)
                Dim index As Integer = CInt(XmlTools.GetAttributeValue("id", typeNode))
                cptIndex.Add(New XmlFileIndexKey(index, cName), typeNode)
            Next
            m_Indexes.Add(CPTsIndex, cptIndex)

            Dim enumIndex As New XmlFileIndex
            Dim eName As String
            For Each typeNode As XmlNode In m_Content.SelectNodes("Enums/Enum")
                eName = XmlTools.GetAttributeValue("name", typeNode)
                Dim index As Integer = CInt(XmlTools.GetAttributeValue("id", typeNode))
                enumIndex.Add(New XmlFileIndexKey(index, eName), typeNode)
            Next
            m_Indexes.Add(EnumsIndex, enumIndex)
        End Sub

#End Region

#Region "Load"
        ''' <summary>
        ''' Returns a tree of nodes describing the type identified by its index. If there are reference nodes
        ''' in the tree, sub-trees of the pointed types are injected in the corresponding sub-tree.
        ''' </summary>
        ''' <param name="source">The source of the type tree (NVT or CPT).</param>
        ''' <param name="typeName">The type tree name.</param>
        ''' <returns></returns>
        Public Overrides Function GetTypeTreeRootNode(source As Drf.TypeTreeSource, typeName As String) As Drf.TreeNodeBase
            ' Resolves the type name to its numeric id and then continues through the index-based
            ' overload.
            Dim index As Integer = Me.Indexes(source).Find(typeName).IndexKey
            Return Me.GetTypeTreeRootNode(source, index)
        End Function

        Protected Overrides Function ReadTypeTreeRootNode(source As TypeTreeSource, typeIndex As Integer) As Drf.TreeNodeBase
            ' An id that is absent from the chosen index yields Nothing, which GetTypes treats as
            ' a type to skip.
            If Not Me.Indexes(source).ContainsKey(typeIndex) Then
                Return Nothing
            End If
            ' The reader is given this file and the XML element of the requested type.
            Dim reader As New XmlTypeTreeReader(Me, Me.Indexes(source)(typeIndex))
            Return reader.GetTypeTreeRootNode(source, typeIndex)
        End Function

        Protected Overrides Function InternalGetEnumerationMembers(enumIndex As Integer, minimum As Integer, maximum As Integer, ByRef enumName As String) As Dictionary(Of Integer, EnumMemberInfo)
            Dim allMembers As New Dictionary(Of Integer, EnumMemberInfo)

            ' Initialize out values.
            enumName = Me.GetEnumerationName(enumIndex)
            ' minimum and maximum are ByVal, so this clamp to the SByte range stays local. For
            ' example, bounds of -500 and 300 become -128 and 127, and members outside that range
            ' are dropped.
            minimum = Math.Max(minimum, SByte.MinValue)
            maximum = Math.Min(maximum, SByte.MaxValue)

            Dim enumNode As XmlNode = Me.Indexes(EnumsIndex)(enumIndex)
            Dim memberNodes As XmlNodeList = enumNode.SelectNodes("Members/Member")
            Dim memberName As String
            For Each node As XmlNode In memberNodes
                memberName = XmlTools.GetAttributeValue("name", node)
                ' The member value is the element's text, converted with CInt.
                Dim value As Integer = CInt(XmlTools.GetNodeValue(node))
                If minimum <= value AndAlso maximum >= value Then
                    ' Dictionary.Add throws ArgumentException if two members inside the range
                    ' share a value.
                    allMembers.Add(value, New EnumMemberInfo(enumIndex, enumName, value, memberName))
                End If
            Next
            Return allMembers
        End Function

        Public Overrides Function GetEnumerationIndex(enumName As String) As Integer
            ' 0 is returned when no enumeration carries the given name.
            Dim result As Integer = 0
            Dim index As XmlFileIndexKey = XmlFileIndexKey.Empty
            index = Me.Indexes(EnumsIndex).Find(enumName)
            If index <> XmlFileIndexKey.Empty Then
                result = index.IndexKey
            End If
            Return result
        End Function

        Public Overrides Function GetEnumerationName(enumIndex As Integer) As String
            ' The empty string is returned when no enumeration carries the given index.
            Dim result As String = String.Empty
            Dim index As XmlFileIndexKey = XmlFileIndexKey.Empty
            index = Me.Indexes(EnumsIndex).Find(enumIndex)
            If index <> XmlFileIndexKey.Empty Then
                result = index.NameKey
            End If
            Return result
        End Function

        ''' <summary>
        ''' Enumerates all enumerations defined in this file. Returned enumerations not have any detailed information user should use <b>GetEnumerationMembers(ByVal enumIndex As Integer)</b>
        ''' function to retrieve detailed information of one enumeration.
        ''' </summary>
        ''' <returns>A <see cref="Dictionary(Of Integer, EnumerationInfo)"/> object containing all enumerations defined in this file.</returns>
        Public Overrides Function GetAllEnumerations() As System.Collections.Generic.Dictionary(Of Integer, EnumerationInfo)
            Dim enumerations As New Dictionary(Of Integer, EnumerationInfo)
            ' Only the id and name stored in the index key are used here; no member elements are
            ' read.
            For Each index As XmlFileIndexKey In Me.Indexes(EnumsIndex).Keys
                enumerations.Add(index.IndexKey, New EnumerationInfo(Me, index.IndexKey, index.NameKey))
            Next
            Return enumerations
        End Function

        Protected Overrides Function GetTypes(source As TypeTreeSource) As TypeDictionary
            Dim types As New TypeDictionary(Me)
            Try
                Dim typeRoot As TreeNodeBase
                ' NetworkVariable selects the NVT index; every other source selects the CPT index.
                For Each indexNode As KeyValuePair(Of XmlFileIndexKey, XmlNode) In m_Indexes(If(source = TypeTreeSource.NetworkVariable, NVTsIndex, CPTsIndex))
                    typeRoot = Nothing
                    ' A failure while reading one type is logged with its file, source and index
                    ' and then skipped, so the remaining types still load.
                    Try
                        typeRoot = ReadTypeTreeRootNode(source, indexNode.Key.IndexKey)
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex, String.Format("Unable to load type information. File: {0}, source:{1}, index:{2}. The error was: ", FilePath, source.ToString(), indexNode.Key.IndexKey))
                    End Try
                    If typeRoot IsNot Nothing Then
                        types.Add(indexNode.Key.IndexKey, typeRoot)
                    End If
                Next

            Catch ex As Exception
                ' Errors outside the per-type read, such as failures from TypeDictionary.Add, are
                ' logged and rethrown.
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
            Return types
        End Function

        Public Overrides Function IsConfigurationPropertyInherited(ByVal typeIndex As Integer) As Boolean
            ' Always throws, for any typeIndex.
            Throw New NotImplementedException("Inherited CPs are not yet supported by Xml DRFs.")
        End Function

#End Region

    End Class
End Namespace
