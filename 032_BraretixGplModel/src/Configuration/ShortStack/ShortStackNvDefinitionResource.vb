' Builds a compact binary table that describes the structured network-variable types of a
' ShortStack device, and writes it to the device only when its CRC differs from the one stored
' there. BuildNvDefinition gathers structured types from a configured list and from the
' network-variable resources. It then walks each type's tree to fill the file, type and field
' arrays, sets the counts and computes the CRC. The recursive field walk shares m_PreviousField,
' so runs of alike leaves collapse into one entry with a repeat count. Both GetConfigurationData
' and InternalConfigureDevice rebuild the table before using it.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Cena
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack
    <Serializable> _
    <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
    <FixedResourceQuantity(1)> _
    <ResourceConfigurationInfo("StructuredNv")> _
    Public Class ShortStackNvDefinitionResource
        Inherits ShortStackResource

        ''' <summary>
        ''' Rebuilt from scratch by each BuildNvDefinition call and not serialized, so it is empty
        ''' after deserialization until the next rebuild.
        ''' </summary>
        <NonSerialized()> _
        Private m_Types As New List(Of TypeFormatInfo)
        ''' <summary>
        ''' Holds the last field entry that was created or extended, which is the only entry a new
        ''' leaf can merge into. It is Nothing at the start of each type, so fields never merge
        ''' across types.
        ''' </summary>
        <NonSerialized()> _
        Private m_PreviousField As DrfFieldInfoProperty

        Public ReadOnly Property Types As List(Of TypeFormatInfo)
            Get
                Return Me.m_Types
            End Get
        End Property

        Public ReadOnly Property Version As ScalarProperty
            Get
                Return DirectCast(Me.Properties("Version"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property Crc As ScalarProperty
            Get
                Return DirectCast(Me.Properties("Crc"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property DrfCount As ScalarProperty
            Get
                Return DirectCast(Me.Properties("DrfCount"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property TypeCount As ScalarProperty
            Get
                Return DirectCast(Me.Properties("TypeCount"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property FieldCount As ScalarProperty
            Get
                Return DirectCast(Me.Properties("FieldCount"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property FileDefinition As DynamicArrayProperty(Of DrfFileInfoProperty)
            Get
                Return DirectCast(Me.Properties("FileDefinition"), DynamicArrayProperty(Of DrfFileInfoProperty))
            End Get
        End Property
        Public ReadOnly Property TypeDefinition As DynamicArrayProperty(Of DrfTypeInfoProperty)
            Get
                Return DirectCast(Me.Properties("TypeDefinition"), DynamicArrayProperty(Of DrfTypeInfoProperty))
            End Get
        End Property
        Public ReadOnly Property FieldDefinition As DynamicArrayProperty(Of DrfFieldInfoProperty)
            Get
                Return DirectCast(Me.Properties("FieldDefinition"), DynamicArrayProperty(Of DrfFieldInfoProperty))
            End Get
        End Property


        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub


        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Version is one byte and Crc follows it, which is why GetControllerCrc reads two
            ' bytes starting one byte past the entry offset.
            Me.Properties.Add(New ScalarProperty(Me, "Version", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New ScalarProperty(Me, "Crc", ScalarPropertyType.UnsignedInteger16Bits))
            Me.Properties.Add(New ScalarProperty(Me, "DrfCount", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New ScalarProperty(Me, "TypeCount", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New ScalarProperty(Me, "FieldCount", ScalarPropertyType.UnsignedInteger16Bits))
            Me.Properties.Add(New ScalarProperty(Me, "Reserved", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New DynamicArrayProperty(Of DrfFileInfoProperty)(Me, "FileDefinition", 0, 15))
            Me.Properties.Add(New DynamicArrayProperty(Of DrfTypeInfoProperty)(Me, "TypeDefinition", 0, 128))
            Me.Properties.Add(New DynamicArrayProperty(Of DrfFieldInfoProperty)(Me, "FieldDefinition", GetType(DrfSimpleFieldInfoProperty), 0, 512))

            ' The counts and tables are excluded from serialization because BuildNvDefinition
            ' recreates them from the current resources before they are used.
            Me.DrfCount.CanBeSerialized = False
            Me.TypeCount.CanBeSerialized = False
            Me.FieldCount.CanBeSerialized = False
            Me.FileDefinition.CanBeSerialized = False
            Me.TypeDefinition.CanBeSerialized = False
            Me.FieldDefinition.CanBeSerialized = False

            ' Unused space in the three tables is filled with 255 bytes, and this padding is part
            ' of what ComputeCrc hashes.
            Me.FileDefinition.PaddingByteValue = 255
            Me.TypeDefinition.PaddingByteValue = 255
            Me.FieldDefinition.PaddingByteValue = 255

            Me.Version.Value = 1
            Me.Save()
        End Sub


        ''' <summary>
        ''' Rebuilds first so the base class returns data derived from the current network-variable
        ''' resources rather than from a stale table.
        ''' </summary>
        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            Me.BuildNvDefinition()
            Return MyBase.GetConfigurationData()
        End Function


        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Braretix.Gpl.Model.Platforms.Platform)
            Me.BuildNvDefinition()

            ' The base write runs only when the device is online and its stored CRC differs from
            ' the freshly computed one. An offline device or a matching CRC skips the write,
            ' although the table is still rebuilt.
            If Me.DevicePlatform.DeviceIsOnline AndAlso Me.GetControllerCrc() <> Me.Crc.Value Then
                MyBase.InternalConfigureDevice(platform)
            End If
        End Sub

        Private Sub BuildNvDefinition()
            Me.m_Types.Clear()

            ' Names from the AutoIncludeChangeableTypes setting are lowered so that the match
            ' against standard type names ignores case.
            Dim configurationSection As ShortStackConfigurationSection = ConfigurationTools.GetSection(Of ShortStackConfigurationSection)()
            Dim changeableTypes As New List(Of String)
            For Each item As String In configurationSection.AutoIncludeChangeableTypes.ToItemList()
                changeableTypes.Add(item.ToLower)
            Next

            ' Structured types named in that list are taken from the standard type file, so they
            ' are included even when no network-variable resource uses them.
            Dim systemFile As Braretix.Network.Data.Lon.Drf.TypeFile = DrfManager.GetFileFromProgramId(Of Braretix.Network.Data.Lon.Drf.TypeFile)(Braretix.Network.Data.Lon.Drf.FileScope.Standard, Braretix.Network.Data.Lon.ProgramIdInfo.Empty, True)


            For Each node As Braretix.Network.Data.Lon.Drf.TreeNodeBase In systemFile.Types(Braretix.Network.Data.Lon.Drf.TypeTreeSource.NetworkVariable).Values
                If node.IsStructure AndAlso changeableTypes.Contains(node.Name.ToLower()) Then
                    Me.m_Types.Add(New Braretix.Network.Data.Lon.TypeFormatInfo(node.NodeInfo.TypeIndex, DirectCast(node.NodeInfo.TypeFile, Drf.DrfFile).Scope, DirectCast(node.NodeInfo.TypeFile, Drf.DrfFile).ProgramId, Braretix.Network.Data.Lon.Drf.TypeTreeSource.NetworkVariable))
                End If
            Next

            ' Adds the structured type of each network-variable resource, skipping those with no
            ' type or tree and those already listed. The skip relies on TypeFormatInfo equality.
            ' List order fixes the order of type entries and therefore the table bytes and the
            ' CRC.
            Dim definitions As List(Of ShortStackNetworkVariableResource) = ResourceManager.GetResources(Of ShortStackNetworkVariableResource)(True)
            For Each nv As ShortStackNetworkVariableResource In definitions
                If nv.Type IsNot Nothing AndAlso nv.Type.TypeRootNode IsNot Nothing AndAlso Not Me.m_Types.Contains(nv.Type) AndAlso nv.Type.TypeRootNode.IsStructure Then
                    Me.m_Types.Add(nv.Type)
                End If
            Next

            ' All three tables are emptied first, because BuildNvTypeDefinition appends to them
            ' and derives indexes from their current sizes.
            Me.FileDefinition.Clear()
            Me.TypeDefinition.Clear()
            Me.FieldDefinition.Clear()
            For Each nvType As TypeFormatInfo In Me.Types
                Me.BuildNvTypeDefinition(nvType)
            Next

            Me.DrfCount.Value = Me.FileDefinition.Elements.Count
            Me.TypeCount.Value = Me.TypeDefinition.Elements.Count
            ' FieldCount weighs each extended entry as 3 and every other entry as 1, e.g. two
            ' simple entries and one extended entry give 5.
            Dim totalFieldCount As Integer
            For Each field As DrfFieldInfoProperty In Me.FieldDefinition.Elements
                If TypeOf field Is DrfExtendedFieldInfoProperty Then
                    totalFieldCount += 3
                Else
                    totalFieldCount += 1
                End If
            Next
            Me.FieldCount.Value = totalFieldCount
            ' The CRC is computed only after the counts and tables are final, since it covers
            ' them.
            Me.ComputeCrc()
            Me.Save()
        End Sub
        ''' <summary>
        ''' Serializes DrfCount, TypeCount, FieldCount, Reserved and the three tables, in that order
        ''' and in the configuration endianness, then stores the CRC16 of that stream in Crc.
        ''' Version and Crc itself are not covered.
        ''' </summary>
        Private Sub ComputeCrc()
            Using stream As New MemoryStream()
                Me.DrfCount.WriteBinaryDataToStream(stream, Me.ConfigurationEndianness)
                Me.TypeCount.WriteBinaryDataToStream(stream, Me.ConfigurationEndianness)
                Me.FieldCount.WriteBinaryDataToStream(stream, Me.ConfigurationEndianness)
                ' Reserved is forced to 255 so that the byte covered by the CRC always has the
                ' same value.
                Me.Properties("Reserved").Value = 255
                DirectCast(Me.Properties("Reserved"), ResourceProperty).WriteBinaryDataToStream(stream, Me.ConfigurationEndianness)
                Me.FileDefinition.WriteBinaryDataToStream(stream, Me.ConfigurationEndianness)
                Me.TypeDefinition.WriteBinaryDataToStream(stream, Me.ConfigurationEndianness)
                Me.FieldDefinition.WriteBinaryDataToStream(stream, Me.ConfigurationEndianness)

                stream.Seek(0, SeekOrigin.Begin)

                Using crcAlgorithm As CRC16 = New CRC16(32773US, UShort.MaxValue, 0US, True, True)
                    crcAlgorithm.OutputEndianness = Me.ConfigurationEndianness
                    ' The hash is written back using the same endianness as both the hashed data
                    ' and the algorithm output.
                    Me.Crc.SetBinaryData(crcAlgorithm.ComputeHash(stream.GetBuffer), Me.ConfigurationEndianness, True)
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Appends one type entry holding its file index, its type index, the position of its first
        ''' field, and a class derived from the fields that the type's tree adds.
        ''' </summary>
        Private Function BuildNvTypeDefinition(ByVal nvType As TypeFormatInfo) As DrfTypeInfoProperty
            Dim nvTypeDefinition As DrfTypeInfoProperty = New DrfTypeInfoProperty(Me.TypeDefinition, "TypeInfo")
            Dim typeNode As TreeNodeBase = nvType.TypeRootNode
            nvTypeDefinition.DrfIndex.Value = Me.GetDrfFileIndex(nvType.TypeRootNode.NodeInfo.TypeFile)
            nvTypeDefinition.TypeIndex.Value = typeNode.NodeInfo.TypeIndex

            ' Class 0 remains when no field was added, or when no added entry is extended or
            ' repeated.
            nvTypeDefinition.TypeClass.Value = 0
            ' Position is the table's binary size divided by 3, the same unit in which
            ' BuildNvDefinition counts an extended entry as 3 and a simple one as 1.
            nvTypeDefinition.FirstFieldIndex.Value = Me.FieldDefinition.GetCurrentBinarySize() / 3
            Dim initialFieldCount As Integer = Me.FieldDefinition.Elements.Count
            Me.BuildNvFieldDefinition(typeNode)
            Dim addedFieldCount As Integer = Me.FieldDefinition.Elements.Count - initialFieldCount
            ' Class 1 applies when the whole type became a single repeated entry. For example, a
            ' structure that holds only an array of four unsigned shorts yields one entry with
            ' Repeat 3.
            If addedFieldCount = 1 AndAlso DirectCast(Me.FieldDefinition.Elements(initialFieldCount), DrfFieldInfoProperty).Repeat.Value > 0 Then
                nvTypeDefinition.TypeClass.Value = 1
            Else
                ' Class 2 applies when any added entry is extended or repeated and the class 1
                ' case did not apply.
                For i As Integer = initialFieldCount To Me.FieldDefinition.Elements.Count - 1
                    If TypeOf Me.FieldDefinition.Elements(i) Is DrfExtendedFieldInfoProperty Then
                        nvTypeDefinition.TypeClass.Value = 2
                        Exit For
                    ElseIf DirectCast(Me.FieldDefinition.Elements(i), DrfFieldInfoProperty).Repeat.Value > 0 Then
                        nvTypeDefinition.TypeClass.Value = 2
                        Exit For
                    End If
                Next
            End If

            Me.TypeDefinition.Add(nvTypeDefinition)

            ' Reset so that the first leaf of the next type cannot merge into this type's last
            ' entry.
            Me.m_PreviousField = Nothing

            Return nvTypeDefinition
        End Function

        ''' <summary>
        ''' Standard-scope files map to 0. Any other file gets its 1-based position in
        ''' FileDefinition and is appended on first use, so files X, Y and X met in turn give 1, 2
        ''' and 1.
        ''' </summary>
        Private Function GetDrfFileIndex(ByVal drfFile As Braretix.Network.Data.Lon.Drf.TypeFile) As Integer
            If DirectCast(drfFile, Drf.DrfFile).Scope = Braretix.Network.Data.Lon.Drf.FileScope.Standard Then
                Return 0
            End If

            Dim fileInfo As DrfFileInfoProperty
            For i As Integer = 0 To Me.FileDefinition.Elements.Count - 1
                fileInfo = DirectCast(Me.FileDefinition.Elements(i), DrfFileInfoProperty)
                If fileInfo.TypeFile.Equals(drfFile) Then
                    Return i + 1
                End If
            Next

            'Create new file entry
            fileInfo = New DrfFileInfoProperty(Me.FileDefinition, "FileInfo")
            ' The entry is added before its TypeFile is set. The returned count equals the new
            ' entry's 1-based position.
            Me.FileDefinition.Add(fileInfo)
            fileInfo.TypeFile = drfFile
            Return Me.FileDefinition.Elements.Count
        End Function

        ''' <summary>
        ''' Dispatches on the node's class; a node of any other class adds no field.
        ''' </summary>
        Private Sub BuildNvFieldDefinition(ByVal currentNode As TreeNodeBase)
            If TypeOf currentNode Is ArrayTreeNode Then
                Me.BuildArrayFieldDefinition(DirectCast(currentNode, ArrayTreeNode))
            ElseIf TypeOf currentNode Is StructureTreeNode Then
                Me.BuildStructureFieldDefinition(DirectCast(currentNode, StructureTreeNode))
            ElseIf TypeOf currentNode Is ScalarTreeNode Then
                Me.BuildScalarFieldDefinition(DirectCast(currentNode, ScalarTreeNode))
            ElseIf TypeOf currentNode Is EnumTreeNode Then
                Me.BuildEnumFieldDefinition(DirectCast(currentNode, EnumTreeNode))
            End If
        End Sub

        Private Sub BuildArrayFieldDefinition(ByVal treeNode As ArrayTreeNode)
            If treeNode.Nodes.Count > 0 Then
                ' Arrays of structures are walked element by element, since each element can hold
                ' several kinds of field. For other arrays only the first element is built, and
                ' the scalar builders cover the remaining elements through Repeat. An empty array
                ' adds nothing.
                If treeNode.Nodes(0).IsStructure Then
                    For Each node As TreeNodeBase In treeNode.Nodes
                        Me.BuildNvFieldDefinition(node)
                    Next
                Else
                    Me.BuildNvFieldDefinition(treeNode.Nodes(0))
                End If
            End If
        End Sub

        Private Sub BuildStructureFieldDefinition(ByVal treeNode As StructureTreeNode)
            For Each node As TreeNodeBase In treeNode.Nodes
                Me.BuildNvFieldDefinition(node)
            Next
        End Sub

        ''' <summary>
        ''' Enum entries use the fixed field type 8 and no scaling. When CanMergePreviousFieldWith
        ''' accepts the node as unscaled, the previous entry's Repeat rises instead, up to 15.
        ''' </summary>
        Private Sub BuildEnumFieldDefinition(ByVal treeNode As EnumTreeNode)
            If Me.CanMergePreviousFieldWith(treeNode, False) AndAlso Me.m_PreviousField.Repeat.Value < 15 Then
                Me.m_PreviousField.Repeat.Value += 1
            Else
                Dim fieldInfo As DrfSimpleFieldInfoProperty = New DrfSimpleFieldInfoProperty(Me.FieldDefinition, "FieldInfo")
                fieldInfo.FieldType.Value = 8
                ' Offsets are stored in bits, so ByteOffset 4 gives 32.
                fieldInfo.Offset.Value = treeNode.ByteOffset * 8
                fieldInfo.TreeNode = treeNode
                Me.FieldDefinition.Add(fieldInfo)
                Me.m_PreviousField = fieldInfo
            End If
        End Sub

        Private Sub BuildScalarFieldDefinition(ByVal treeNode As ScalarTreeNode)
            ' Leaves that DrfSimpleFieldInfoProperty can encode get a simple entry; all others get
            ' an extended entry that carries three scale factors.
            If DrfSimpleFieldInfoProperty.CanCompileAsSimpleField(treeNode) Then
                Me.BuildSimpleScalarFieldDefinition(treeNode)
            Else
                Me.BuildComplexScalarFieldDefinition(treeNode)
            End If
        End Sub

        Private Sub BuildComplexScalarFieldDefinition(ByVal treeNode As ScalarTreeNode)
            ' An extended leaf merges only into an extended predecessor. Unlike the simple and
            ' enum paths, this Repeat has no limit of 15.
            If Me.CanMergePreviousFieldWith(treeNode, False) Then
                Me.m_PreviousField.Repeat.Value += 1
            Else
                'Section did not fit in a simple field or cannot be merged with existing field, create an extended field
                Dim fieldInfo As DrfExtendedFieldInfoProperty = New DrfExtendedFieldInfoProperty(Me.FieldDefinition, "FieldInfo")
                fieldInfo.FieldType.Value = CInt(Me.GetNetworkVariableFieldTypeFromTreeNodeType(treeNode))
                fieldInfo.TreeNode = treeNode
                fieldInfo.Offset.Value = treeNode.ByteOffset * 8
                fieldInfo.ScaleA.Value = treeNode.Scale.ScaleA
                fieldInfo.ScaleB.Value = treeNode.Scale.ScaleB
                fieldInfo.ScaleC.Value = treeNode.Scale.ScaleC
                If TypeOf treeNode Is BitFieldTreeNode Then
                    ' Bit fields add their bit offset, so ByteOffset 2 with BitOffset 3 gives 19.
                    fieldInfo.Offset.Value += DirectCast(treeNode, BitFieldTreeNode).BitOffset
                End If

                ' A leaf directly inside an array sets Repeat to the element count minus one, so
                ' an array of 4 gives Repeat 3 and the one entry stands for every element.
                If TypeOf treeNode.Parent Is ArrayTreeNode Then
                    fieldInfo.Repeat.Value = treeNode.Parent.Nodes.Count - 1
                End If

                Me.FieldDefinition.Add(fieldInfo)
                Me.m_PreviousField = fieldInfo
            End If
        End Sub

        Private Sub BuildSimpleScalarFieldDefinition(ByVal treeNode As ScalarTreeNode)
            ' A simple leaf may merge into either a simple or an extended predecessor, up to
            ' Repeat 15.
            If Me.CanMergePreviousFieldWith(treeNode, True) AndAlso Me.m_PreviousField.Repeat.Value < 15 Then
                Me.m_PreviousField.Repeat.Value += 1
            Else
                Dim fieldInfo As DrfSimpleFieldInfoProperty = New DrfSimpleFieldInfoProperty(Me.FieldDefinition, "FieldInfo")
                fieldInfo.FieldType.Value = CInt(Me.GetNetworkVariableFieldTypeFromTreeNodeType(treeNode))
                fieldInfo.Offset.Value = treeNode.ByteOffset * 8
                fieldInfo.TreeNode = treeNode
                ' ScaleA is set through ScaleAActualValue, which is also the value
                ' CanMergePreviousFieldWith compares for simple entries.
                fieldInfo.ScaleAActualValue = treeNode.Scale.ScaleA
                fieldInfo.ScaleB.Value = treeNode.Scale.ScaleB
                If TypeOf treeNode Is BitFieldTreeNode Then
                    fieldInfo.Offset.Value += DirectCast(treeNode, BitFieldTreeNode).BitOffset
                End If

                If TypeOf treeNode.Parent Is ArrayTreeNode Then
                    fieldInfo.Repeat.Value = treeNode.Parent.Nodes.Count - 1
                End If

                Me.FieldDefinition.Add(fieldInfo)
                Me.m_PreviousField = fieldInfo
            End If
        End Sub

        ''' <summary>
        ''' A merge needs a previous entry and the same field type. It also needs a byte offset past
        ''' the previous entry's node, unless the current node is a bit field, and equal ScaleA,
        ''' ScaleB and ScaleC. An extended leaf may merge only into an extended entry.
        ''' </summary>
        Private Function CanMergePreviousFieldWith(ByVal currentNode As TreeNodeBase, ByVal currentIsSimple As Boolean) As Boolean
            If Me.m_PreviousField Is Nothing OrElse Me.m_PreviousField.FieldType.Value <> CInt(Me.GetNetworkVariableFieldTypeFromTreeNodeType(currentNode)) OrElse (Not TypeOf currentNode Is BitFieldTreeNode AndAlso currentNode.ByteOffset <= Me.m_PreviousField.TreeNode.ByteOffset) Then
                Return False
            End If

            Dim scaleA As Integer
            If TypeOf Me.m_PreviousField Is DrfSimpleFieldInfoProperty Then
                scaleA = DirectCast(Me.m_PreviousField, DrfSimpleFieldInfoProperty).ScaleAActualValue
            Else
                scaleA = CInt(Me.m_PreviousField.ScaleA.Value)
            End If
            Dim scaleB As Integer = CInt(Me.m_PreviousField.ScaleB.Value)
            ' A simple predecessor has no ScaleC, so it counts as 0 and merges only with nodes
            ' whose ScaleC is 0.
            Dim scaleC As Integer
            If TypeOf Me.m_PreviousField Is DrfExtendedFieldInfoProperty Then
                scaleC = CInt(DirectCast(Me.m_PreviousField, DrfExtendedFieldInfoProperty).ScaleC.Value)
            End If
            Dim currentScaleA, currentScaleB, currentScaleC As Integer
            If TypeOf currentNode Is ScalarTreeNode Then
                currentScaleA = DirectCast(currentNode, ScalarTreeNode).Scale.ScaleA
                currentScaleB = DirectCast(currentNode, ScalarTreeNode).Scale.ScaleB
                currentScaleC = DirectCast(currentNode, ScalarTreeNode).Scale.ScaleC
            Else
                ' Non-scalar nodes such as enums compare as ScaleA 1, ScaleB 0 and ScaleC 0.
                currentScaleA = 1
            End If

            If scaleA <> currentScaleA OrElse scaleB <> currentScaleB OrElse scaleC <> currentScaleC Then
                Return False
            End If

            If currentIsSimple Then
                Return True
            End If

            Return TypeOf Me.m_PreviousField Is DrfExtendedFieldInfoProperty
        End Function

        ''' <summary>
        ''' Maps a node's base type to a field type code. A type not listed leaves the function
        ''' without a Return, so the result is the enum's zero value.
        ''' </summary>
        Private Function GetNetworkVariableFieldTypeFromTreeNodeType(ByVal treeNode As TreeNodeBase) As NetworkVariableFieldType
            Select Case treeNode.NodeInfo.Type
                Case NodeType.Bitfield
                    Dim fieldType As NetworkVariableFieldType = NetworkVariableFieldType.Unsigned1Bit
                    ' Bit fields step up from Unsigned1Bit by their size, plus 8 more when signed;
                    ' a signed 3-bit field gives Unsigned1Bit + 10.
                    fieldType += CInt(DirectCast(treeNode, BitFieldTreeNode).BitSize) - 1
                    If DirectCast(treeNode, BitFieldTreeNode).Signed Then
                        fieldType += 8
                    End If
                    Return fieldType
                Case NodeType.Float
                    Return NetworkVariableFieldType.Float
                Case NodeType.SignedShort
                    Return NetworkVariableFieldType.SignedShort
                Case NodeType.SignedLong
                    Return NetworkVariableFieldType.SignedLong
                Case NodeType.SignedQuad
                    Return NetworkVariableFieldType.SignedQuad
                Case NodeType.SignedShort
                    Return NetworkVariableFieldType.SignedShort
                Case NodeType.UnsignedShort
                    Return NetworkVariableFieldType.UnsignedShort
                Case NodeType.UnsignedLong
                    Return NetworkVariableFieldType.UnsignedLong
                Case NodeType.UnsignedQuad
                    Return NetworkVariableFieldType.UnsignedQuad
                    ' Tolerate 1-byte types here.
                Case NodeType.UnsignedChar
                    Return NetworkVariableFieldType.UnsignedShort
                Case NodeType.SignedChar
                    Return NetworkVariableFieldType.SignedShort
            End Select
        End Function

        ''' <summary>
        ''' Reads the CRC currently stored on the device. The memory map entry named by this class's
        ''' ResourceConfigurationInfo attribute supplies the file and offset, and two bytes are read
        ''' just after the Version byte.
        ''' </summary>
        Private Function GetControllerCrc() As Integer
            Dim resourceInfo As ResourceConfigurationInfoAttribute = DirectCast(Me.GetType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
            Dim memoryMapEntry As MemoryMapEntry = DirectCast(DirectCast(Me.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry(resourceInfo.ComponentName)
            Dim lonService As ILonService = Me.DevicePlatform.Device.GetService(Of ILonService)()
            Dim address As Integer = memoryMapEntry.FileOffset + 1
            Dim rawData As Byte() = lonService.ReadFtpFile(memoryMapEntry.FileId, address, 2)
            ' Bytes are combined low byte first, so 0x34 followed by 0x12 gives 0x1234.
            Return (CInt(rawData(1)) << 8) Or rawData(0)
        End Function
    End Class

End Namespace
