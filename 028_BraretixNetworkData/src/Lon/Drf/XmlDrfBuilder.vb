' Turns compiled LonMark device resource files into indented XML files, one per resource set,
' written into the output directory given at construction. A build starts either from a device
' template or from a single scope and program ID. It first gathers the type, format and language
' files that the start point refers to, keyed by file scope. It then follows references from set
' to set until no new scope turns up, and writes each resulting set that is not skipped. The
' public flags decide which attributes and strings are written, and whether an existing output
' file is kept or regenerated. Failures are collected per set and raised together at the end.
#Region " Imports directives "
Imports System.Xml
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Braretix.Network.Data.Lon.Drf.CustomUnits
Imports Braretix.Shared.Runtime
#End Region

Namespace Lon.Drf

#Region "XmlDrfBuilder"

  ''' <summary>
  ''' Provides methods to build Xml Drf file(s) optimized for LonMark device
  ''' </summary>
  Public Class XmlDrfBuilder

#Region "Fields and private variables"
    ''' <summary>
    ''' Folder that every output file path is combined with; it is set only by the constructor.
    ''' </summary>
    Private m_OutputDirectory As String
    ''' <summary>
    ''' Scope and program ID pairs that are not written and whose own dependencies are not followed.
    ''' The list is handed out through BuildExclusions, so callers fill it before starting a build.
    ''' </summary>
    Private m_BuildExclusions As New List(Of Tuple(Of FileScope, ProgramIdInfo))
#End Region

#Region "Properties"
    ''' <summary>
    ''' When False, any set whose key is FileScope.Standard is left out of writing, though it still
    ''' ends dependency resolution.
    ''' </summary>
    Public Property GenerateStandardDrf As Boolean = False
    Public Property GenerateOriginalFileAttribute As Boolean = False
    Public Property GenerateOriginalCrcAttribute As Boolean = False
    ''' <summary>
    ''' When True, the file is indented by one character, and the originalFile/originalCrc
    ''' attributes, localized name and comment ids and full type names are dropped. The Strings
    ''' section is also narrowed to the ids the units and formats actually use.
    ''' </summary>
    Public Property OptimizeFileSize As Boolean = False
    Public Property OutputFileNameStyle As XmlDrfFileNameStyle = XmlDrfFileNameStyle.DrfSetName
    ''' <summary>
    ''' Makes ShouldRebuid return True at once, so existing output files are always overwritten.
    ''' </summary>
    Public Property ForceRebuild As Boolean = False

    ''' <summary>
    ''' Returns the live list, not a copy; entries added by a caller take effect on the next build.
    ''' </summary>
    Public ReadOnly Property BuildExclusions As List(Of Tuple(Of FileScope, ProgramIdInfo))
      Get
        Return m_BuildExclusions
      End Get
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initializes a new instance of XmlDrfBuilder class
    ''' </summary>
    ''' <param name="outputDirectroty">The directory where xml Drf files will be generated</param>
    Public Sub New(ByVal outputDirectroty As String)
      ' The path is stored as given; it is neither checked nor created here, so a missing folder
      ' only shows up when the writer opens the file.
      m_OutputDirectory = outputDirectroty
    End Sub
#End Region

#Region "Interface"
    ''' <summary>
    ''' Generates all required xml Drf files for an AX device based on its <see cref="LonXmlDeviceTemplate"/>
    ''' </summary>
    ''' <param name="devicePid">The <see cref="ProgramIdInfo"/> uniquely identifying the device template</param>
    Public Sub BuildFromDeviceTemplate(ByVal devicePid As ProgramIdInfo)
      ' Initialize a device from the xml template
      Dim deviceTemplate = LonXmlDeviceTemplateManager.GetTemplate(devicePid)
      ' The device is built without a parent only to walk its sub-objects; it is not kept after
      ' the build.
      Dim device As New Braretix.Network.Data.Lon.AX.AXDevice(Nothing)
      device.InitializeFromDeviceTemplate(deviceTemplate)
      ' Compute the dependencies required by this device
      Dim dependencies As IDictionary(Of FileScope, ProgramIdInfo) = GetDeviceDependencies(device)
      ' Resolve recursively the dependencies from DrfSets
      dependencies = ResolveDependencies(dependencies)
      ' Excluded and standard sets are still present in the resolved dictionary, and it is Build
      ' that skips them.
      Build(dependencies)
    End Sub

    ''' <summary>
    ''' Same pipeline as BuildFromDeviceTemplate, but seeded with one set and everything its type
    ''' trees reference.
    ''' </summary>
    Public Sub BuildFromDrfSet(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo)
      Dim dependencies As IDictionary(Of FileScope, ProgramIdInfo) = GetDrfSetDependencies(fileScope, programId)
      dependencies = ResolveDependencies(dependencies)
      Build(dependencies)
    End Sub

#End Region

#Region "Compute DRF dependencies"
    ''' <summary>
    ''' Builds each set independently, so one failing file does not stop the others. Each failure is
    ''' kept and all of them are thrown together as one XmlDrfBuildException, for example "Failed to
    ''' build 2 of 5 XmlDrf file(s)".
    ''' </summary>
    Private Sub Build(ByVal drfSetCollection As IDictionary(Of FileScope, ProgramIdInfo))
      Dim exceptions As New List(Of Exception)
      For Each drfSet In drfSetCollection
        Try
          ' Standard sets are skipped only while GenerateStandardDrf is False; exclusions are
          ' checked for every scope.
          If (GenerateStandardDrf = False AndAlso drfSet.Key = FileScope.Standard) Then
            ' Skip standard drf file generation
            Continue For
          ElseIf (IsDrfSetExcluded(drfSet.Key, drfSet.Value)) Then
            ' Skip excluded DrfSet
            Continue For
          Else : Build(drfSet.Key, drfSet.Value)
          End If
        Catch ex As Exception
          ' Swallowing here is what lets the loop go on; the exception resurfaces inside the
          ' aggregate thrown below.
          exceptions.Add(ex)
        End Try
      Next
      If exceptions.Count <> 0 Then
        Throw New XmlDrfBuildException(String.Format("Failed to build {0} of {1} XmlDrf file(s)", exceptions.Count, drfSetCollection.Count), exceptions)
      End If
    End Sub


    ''' <summary>
    ''' Writes one output file, unless an existing one is judged current. On any failure the partial
    ''' file is deleted and a DrfFileException carrying the path, scope and program ID is thrown.
    ''' </summary>
    Private Sub Build(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo)
      ' Full path of the output file
      Dim outputFileName As String = XmlCatalog.GetFileNameFromProgramID(fileScope, programId, OutputFileNameStyle, True)
      ' The file name follows OutputFileNameStyle, so two styles can give two different files for
      ' the same set.
      Dim outputFilePath As String = IO.Path.Combine(m_OutputDirectory, outputFileName)
      ' Don't rebuild if the file already exists
      If IO.File.Exists(outputFilePath) = True AndAlso (Not ShouldRebuid(outputFilePath, fileScope, programId)) Then Exit Sub
      ' Build the xml Drf file
      Try
        ' The writer creates or truncates the target file, which is why an existing file must pass
        ' the ShouldRebuid check first.
        Using writer As New XmlTextWriter(outputFilePath, Text.Encoding.UTF8)
          writer.Formatting = Formatting.Indented
          ' Indentation is reduced only in optimized mode; indented formatting stays on either
          ' way.
          If (OptimizeFileSize) Then writer.Indentation = 1

          ' Start of document
          writer.WriteStartDocument()
          ' Everything inside the DrfSet root element comes from here; WriteStartDocument and
          ' WriteEndDocument only frame it.
          WriteDrfElements(fileScope, programId, writer)
          ' All done in this Rib
          writer.WriteEndDocument()
        End Using
      Catch ex As Exception
        ' Something went wrong, delete the file and generate a DrfException
        ErrorManager.LogErrorBackgroundOnly(ex)
        ' The delete gets its own try, so a failed cleanup is only logged and does not hide the
        ' first exception.
        Try
          IO.File.Delete(outputFilePath)
        Catch ex2 As Exception
          ErrorManager.LogErrorBackgroundOnly(ex2)
        End Try
        Dim exc As New DrfFileException(String.Format("Failed to generate file {0}", outputFilePath), ex)
        exc.Filename = outputFilePath
        exc.Scope = fileScope
        exc.ProgramId = programId.ToString
        Throw exc
      End Try
    End Sub

    ''' <summary>
    ''' Compares the originalCrc attributes stored in the existing file with the CRCs of the current
    ''' type, format and language source files. Only when all three agree is the file kept.
    ''' </summary>
    Private Function ShouldRebuid(ByVal outputFilePath As String, ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo)
      ' Checked before the file is opened, so a forced rebuild never reads the old file.
      If ForceRebuild Then Return True
      Dim rebuildRequired As Boolean = False
      Try
        ' Load the document
        Dim doc As New XmlDocument()
        ' An unreadable or malformed file makes Load throw, and the catch below turns that into a
        ' rebuild.
        doc.Load(outputFilePath)

        Dim drfSetNode As XmlNode = doc.DocumentElement

        ' Check type definitions
        Dim typeCrcNode As XmlNode = drfSetNode.SelectSingleNode("TypeDefinitions/@originalCrc")
        ' A missing attribute becomes an empty string. This matches only when the matching source
        ' file is also missing, so a file written without GenerateOriginalCrcAttribute or in
        ' optimized mode is rebuilt whenever its source exists.
        Dim typeCrc As String = If(typeCrcNode IsNot Nothing, typeCrcNode.Value, String.Empty)

        ' Check format definitions
        Dim formatCrcNode As XmlNode = drfSetNode.SelectSingleNode("FormatDefinitions/@originalCrc")
        Dim formatCrc As String = If(formatCrcNode IsNot Nothing, formatCrcNode.Value, String.Empty)

        ' Check language definitions
        Dim langCrcNode As XmlNode = drfSetNode.SelectSingleNode("LanguageDefinitions/@originalCrc")
        Dim langCrc As String = If(langCrcNode IsNot Nothing, langCrcNode.Value, String.Empty)

        ' False is passed here as in every writer below, and a Nothing result is handled as an
        ' empty CRC.
        Dim typeFile As TypeFile = DrfManager.GetFileFromProgramId(Of TypeFile)(fileScope, programId, False)
        ' The 4-byte CRC is read as a UInt32 in machine byte order and formatted as 8 upper-case
        ' hex digits, such as 255 giving "000000FF". This is the same format the writers put into
        ' originalCrc, so the strings compare directly.
        Dim typeFileCrc As String = If(typeFile IsNot Nothing, BitConverter.ToUInt32(typeFile.Crc32, 0).ToString("X8"), String.Empty)

        Dim formatFile As FormatFile = DrfManager.GetFileFromProgramId(Of FormatFile)(fileScope, programId, False)
        Dim formatFileCrc As String = If(formatFile IsNot Nothing, BitConverter.ToUInt32(formatFile.Crc32, 0).ToString("X8"), String.Empty)

        Dim langFile As LanguageFile = DrfManager.GetFileFromProgramId(Of LanguageFile)(fileScope, programId, False)
        Dim langFileCrc As String = If(langFile IsNot Nothing, BitConverter.ToUInt32(langFile.Crc32, 0).ToString("X8"), String.Empty)

        ' True here means all three CRCs match, which is the case where the file is current.
        rebuildRequired = (typeCrc = typeFileCrc AndAlso formatCrc = formatFileCrc AndAlso langCrc = langFileCrc)
      Catch ex As Exception
        ' Catch silently and force rebuild
        Return True
      End Try
      ' Negated, so the function returns True, meaning rebuild, as soon as any of the three CRCs
      ' differs.
      Return Not rebuildRequired
    End Function

    Private Function IsDrfSetExcluded(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo) As Boolean
      ' Linear search on exact equality of both scope and program ID; a match on scope alone does
      ' not exclude.
      If BuildExclusions.Find(Function(t) t.Item1 = fileScope AndAlso t.Item2 = programId) IsNot Nothing Then Return True
      Return False
    End Function


    ''' <summary>
    ''' Element order is fixed: types, formats, profiles, languages. Each section is written even
    ''' when its source file is absent, and is then left without content.
    ''' </summary>
    Private Sub WriteDrfElements(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal writer As XmlTextWriter)
      writer.WriteStartElement("DrfSet")
      ' The FileScope value is converted implicitly to the attribute string.
      writer.WriteAttributeString("scope", fileScope)
      writer.WriteAttributeString("programId", programId.ToString(fileScope, True))
      ' The name attribute always uses the DrfSetName style, whatever OutputFileNameStyle picked
      ' for the file name.
      writer.WriteAttributeString("name", IO.Path.GetFileNameWithoutExtension(XmlCatalog.GetFileNameFromProgramID(fileScope, programId, XmlDrfFileNameStyle.DrfSetName, True)))

      ' TypeDefinitions
      writer.WriteStartElement("TypeDefinitions")
      WriteDrfTypeDefinitionAttributes(fileScope, programId, writer)
      WriteDrfTypeElements(fileScope, programId, writer)
      WriteDrfEnumerationElements(fileScope, programId, writer)
      writer.WriteEndElement()

      ' Formats
      writer.WriteStartElement("FormatDefinitions")
      WriteDrfFormatDefinitionAttributes(fileScope, programId, writer)
      WriteDrfFormatElements(fileScope, programId, writer)
      writer.WriteEndElement()

      ' Profiles
      writer.WriteStartElement("ProfileDefinitions")
      ' ProfileDefinitions is always written empty.
      writer.WriteEndElement()

      ' Languages
      writer.WriteStartElement("LanguageDefinitions")
      WriteDrfLanguageDefinitionAttributes(fileScope, programId, writer)
      WriteDrfLanguageElements(fileScope, programId, writer)
      writer.WriteEndElement()

      writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' A device's dependencies are the union of those of all its sub-object collections, nested
    ''' objects included.
    ''' </summary>
    Private Function GetDeviceDependencies(ByVal device As AX.AXDevice) As IDictionary(Of FileScope, ProgramIdInfo)
      Return GetEntityDependencies(device.SubObjects)
    End Function

    ''' <summary>
    ''' Walks the object tree recursively. LonMark objects only pass through to their sub-objects,
    ''' while network variables and configuration properties add the type file of their root type
    ''' and every reference inside that type tree. Their own sub-objects are visited too.
    ''' Collections of any other child type are ignored.
    ''' </summary>
    Private Function GetEntityDependencies(ByVal entityCollection As NetworkObjectCollectionCollection) As IDictionary(Of FileScope, ProgramIdInfo)
      Dim dependencies As New Dictionary(Of FileScope, ProgramIdInfo)
      ' The dictionary is keyed by scope, so it keeps one program ID per scope; the first one met
      ' wins and later ones for the same scope are dropped.
      For Each objectCollection As NetworkObjectCollection In entityCollection
        If objectCollection.ChildType Is GetType(LonMarkObject) Then
          For Each lonMarkObject As LonMarkObject In objectCollection
            MergeDependencies(dependencies, GetEntityDependencies(lonMarkObject.SubObjects))
          Next
        ElseIf objectCollection.ChildType Is GetType(NetworkVariable) Then
          For Each nvInstance As NetworkVariable In objectCollection
            If Not dependencies.ContainsKey(nvInstance.RootFieldNode.NodeInfo.TypeFile.Scope) Then
              dependencies.Add(nvInstance.RootFieldNode.NodeInfo.TypeFile.Scope, nvInstance.RootFieldNode.NodeInfo.TypeFile.ProgramId)
            End If
            MergeDependencies(dependencies, GetTypeDependencies(nvInstance.RootFieldNode))
            ' Sub-objects of a network variable, such as attached properties, go through this same
            ' method.
            MergeDependencies(dependencies, GetEntityDependencies(nvInstance.SubObjects))
          Next
        ElseIf objectCollection.ChildType Is GetType(ConfigurationProperty) Then
          For Each cptInstance As ConfigurationProperty In objectCollection
            If Not dependencies.ContainsKey(cptInstance.RootFieldNode.NodeInfo.TypeFile.Scope) Then
              dependencies.Add(cptInstance.RootFieldNode.NodeInfo.TypeFile.Scope, cptInstance.RootFieldNode.NodeInfo.TypeFile.ProgramId)
            End If
            MergeDependencies(dependencies, GetTypeDependencies(cptInstance.RootFieldNode))
            MergeDependencies(dependencies, GetEntityDependencies(cptInstance.SubObjects))
          Next
        End If
      Next
      Return dependencies
    End Function

    ''' <summary>
    ''' The set always depends on itself; references found in its network variable and configuration
    ''' property type trees are added after it.
    ''' </summary>
    Private Function GetDrfSetDependencies(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo) As IDictionary(Of FileScope, ProgramIdInfo)
      Dim dependencies As New Dictionary(Of FileScope, ProgramIdInfo)
      dependencies.Add(fileScope, programId)
      ' This call passes True, unlike the writers, which pass False; a Nothing result still leaves
      ' just the set itself.
      Dim typeFile As TypeFile = DrfManager.GetFileFromProgramId(Of TypeFile)(fileScope, programId, True)
      If typeFile IsNot Nothing Then
        For Each nvType As TreeNodeBase In typeFile(TypeTreeSource.NetworkVariable).Values
          MergeDependencies(dependencies, GetTypeDependencies(nvType))
        Next
        For Each nvType As TreeNodeBase In typeFile(TypeTreeSource.ConfigurationProperty).Values
          MergeDependencies(dependencies, GetTypeDependencies(nvType))
        Next
      End If
      Return dependencies
    End Function

    ''' <summary>
    ''' Collects the type files referenced from a type tree, by recursing into child nodes. A
    ''' reference node adds the file that holds the referenced type.
    ''' </summary>
    Private Function GetTypeDependencies(ByVal typeNode As TreeNodeBase) As IDictionary(Of FileScope, ProgramIdInfo)
      Dim dependencies As New Dictionary(Of FileScope, ProgramIdInfo)
      ' The dictionary is new here, so this check is only about the current node; merging later
      ' keeps the first entry per scope.
      If (typeNode.NodeInfo.Type = NodeType.Reference AndAlso Not dependencies.ContainsKey(DirectCast(typeNode.NodeInfo, ReferenceNodeInfo).ReferenceInfo.TypeFile.Scope)) Then
        dependencies.Add(DirectCast(typeNode.NodeInfo, ReferenceNodeInfo).ReferenceInfo.TypeFile.Scope, DirectCast(typeNode.NodeInfo, ReferenceNodeInfo).ReferenceInfo.TypeFile.ProgramId)
      End If

      'To skip the Profile (in case the CPT is an Alias) we dependencies on ReferenceNodeInfo or a CustomDrfTypeNode
      'this to avoid trying to get a reference.
      If (typeNode.NodeInfo.Type = NodeType.Struct AndAlso TypeOf typeNode.NodeInfo Is CustomDrfTypeNodeInfo) Then
        ' Children of a custom struct node are never visited, so references below it add nothing.
        Return dependencies
      End If

      If typeNode.HasChildren Then
        ' Reference nodes also reach this loop, so any children they have are searched as well.
        For Each fieldNode As TreeNodeBase In typeNode.Nodes
          MergeDependencies(dependencies, GetTypeDependencies(fieldNode))
        Next
      End If
      Return dependencies
    End Function

    ''' <summary>
    ''' Worklist closure. It takes any remaining entry, records it, and queues that set's own
    ''' dependencies, until nothing new is left. Each scope is expanded at most once because result
    ''' is checked first. This also ends cycles, such as A referring to B and B back to A.
    ''' </summary>
    Private Function ResolveDependencies(ByVal drfSetCollection As IDictionary(Of FileScope, ProgramIdInfo)) As IDictionary(Of FileScope, ProgramIdInfo)
      Dim result As New Dictionary(Of FileScope, ProgramIdInfo)
      Dim work As New Dictionary(Of FileScope, ProgramIdInfo)(drfSetCollection)
      While work.Count > 0
        ' The first key in the dictionary's enumeration order is taken; that order is not
        ' guaranteed, so a scope reached with two program IDs keeps whichever is processed first.
        Dim key As FileScope = work.Keys(0)
        Dim value As ProgramIdInfo = work(key)
        work.Remove(key)
        If (result.ContainsKey(key)) Then
          Continue While
        Else
          result.Add(key, value)
          ' Standard and excluded sets are recorded but not expanded, so nothing they reference is
          ' pulled in through them.
          If key = FileScope.Standard Then
            Continue While
          ElseIf IsDrfSetExcluded(key, value) = True Then
            Continue While
          Else : MergeDependencies(work, GetDrfSetDependencies(key, value))
          End If
        End If
      End While
      Return result
    End Function

    ''' <summary>
    ''' Adds only keys not already present, so existing entries are never replaced; for example,
    ''' merging {Standard: P2} into {Standard: P1} keeps P1.
    ''' </summary>
    Private Sub MergeDependencies(ByVal mainCollection As IDictionary(Of FileScope, ProgramIdInfo), ByVal collectionToAdd As IDictionary(Of FileScope, ProgramIdInfo))
      For Each kvp As KeyValuePair(Of FileScope, ProgramIdInfo) In collectionToAdd
        If Not mainCollection.ContainsKey(kvp.Key) Then
          mainCollection.Add(kvp.Key, kvp.Value)
        End If
      Next
    End Sub
#End Region

#Region "Drf files"

#Region "TypeDefinitions"

    ''' <summary>
    ''' The originalFile and originalCrc attributes need their flag set and OptimizeFileSize off.
    ''' originalCrc is what ShouldRebuid reads on the next run.
    ''' </summary>
    Private Sub WriteDrfTypeDefinitionAttributes(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal writer As XmlTextWriter)
      Dim typeDrfFile As TypeFile = DrfManager.GetFileFromProgramId(Of TypeFile)(fileScope, programId, False)
      If typeDrfFile Is Nothing Then Exit Sub

      If Not OptimizeFileSize AndAlso GenerateOriginalFileAttribute Then writer.WriteAttributeString("originalFile", typeDrfFile.FilePath)
      ' The same 8-digit hex format as ShouldRebuid, so a file written with this attribute
      ' compares equal while its source is unchanged.
      If Not OptimizeFileSize AndAlso GenerateOriginalCrcAttribute Then writer.WriteAttributeString("originalCrc", BitConverter.ToUInt32(typeDrfFile.Crc32, 0).ToString("X8"))
    End Sub

    ''' <summary>
    ''' Writes every network variable type under NVTs and every configuration property type under
    ''' CPTs, each as one recursive Type element.
    ''' </summary>
    Private Sub WriteDrfTypeElements(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal writer As XmlTextWriter)
      Dim typeDrfFile As TypeFile = DrfManager.GetFileFromProgramId(Of TypeFile)(fileScope, programId, False)
      If typeDrfFile Is Nothing Then Exit Sub

      ' NVTs : NetworkVariable type definitions
      writer.WriteStartElement("NVTs")
      For Each nvTypeDef As TreeNodeBase In typeDrfFile(TypeTreeSource.NetworkVariable).Values
        WriteTypeTree(TypeTreeSource.NetworkVariable, nvTypeDef, writer)
      Next
      writer.WriteEndElement()

      ' CPTs: ConfigurationProperty type definitions
      writer.WriteStartElement("CPTs")
      For Each cptTypeDef As TreeNodeBase In typeDrfFile(TypeTreeSource.ConfigurationProperty).Values
        WriteTypeTree(TypeTreeSource.ConfigurationProperty, cptTypeDef, writer)
      Next
      writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes a type tree recursively: the root becomes a Type element and descendants become Node
    ''' elements.
    ''' </summary>
    Private Sub WriteTypeTree(ByVal source As TypeTreeSource, ByVal node As TreeNodeBase, ByVal writer As XmlTextWriter)
      ' Changes the shared node info in place, so later readers of this node also see it as a
      ' Reference.
      If TypeOf node.NodeInfo Is ReferenceNodeInfo Then node.NodeInfo.Type = NodeType.Reference

      writer.WriteStartElement(If(node.IsRoot, "Type", "Node"))
      WriteNodeInfo(source, node, writer)

      ' Array and reference children are not written as nested nodes; arrays are described through
      ' their inner-type attributes and references through their target index.
      If node.HasChildren AndAlso node.NodeInfo.Type <> NodeType.Array AndAlso node.NodeInfo.Type <> NodeType.Reference Then
        writer.WriteStartElement("Nodes")
        For Each fieldNode As TreeNodeBase In node.Nodes
          WriteTypeTree(source, fieldNode, writer)
        Next
        writer.WriteEndElement()
      End If

      writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Attribute order is name, id for roots only, type, then the type-specific details, size, and
    ''' offset.
    ''' </summary>
    Private Sub WriteNodeInfo(ByVal source As TypeTreeSource, ByVal node As TreeNodeBase, ByVal writer As XmlTextWriter)
      Dim nodeInfo As NodeInfo = node.NodeInfo

      writer.WriteAttributeString("name", nodeInfo.Name)
      WriteAttributeIf(node.IsRoot, "id", nodeInfo.TypeIndex.ToString, writer)

      ' Write type name
      writer.WriteAttributeString("type", nodeInfo.Type.ToString)

      WriteNodeTypeDetails(source, node, writer)


      ' Size
      writer.WriteAttributeString("size", nodeInfo.Size)

      ' Offset
      WriteAttributeIf(node.ByteOffset <> 0, "offset", node.ByteOffset, writer)
    End Sub

    ''' <summary>
    ''' Adds the attributes that depend on the node kind, then scalar limits and scale, then the
    ''' localized name, comment and unit ids.
    ''' </summary>
    Private Sub WriteNodeTypeDetails(ByVal source As TypeTreeSource, ByVal node As TreeNodeBase, ByVal writer As XmlTextWriter)
      Dim nodeInfo As NodeInfo = node.NodeInfo
      Select Case nodeInfo.Type

        Case NodeType.Reference
          Dim refInfo As NodeInfo = DirectCast(nodeInfo, ReferenceNodeInfo).ReferenceInfo
          ' Standard scope is implied when refTypeScope is absent; refTypeIndex is always written.
          WriteAttributeIf(refInfo.TypeFile.Scope <> FileScope.Standard, "refTypeScope", refInfo.TypeFile.Scope, writer)
          writer.WriteAttributeString("refTypeIndex", refInfo.TypeIndex)
          WriteAttributeIf(Not OptimizeFileSize, "fullTypeName", GetFullTypeName(refInfo.TypeFile, refInfo.Name), writer)

        Case NodeType.Enumeration
          ' The node is assigned straight to the specific node class; a node of another class
          ' would throw here.
          Dim enumTreeNode As EnumTreeNode = node
          writer.WriteAttributeString("enumScope", enumTreeNode.Scope)
          writer.WriteAttributeString("enumIndex", enumTreeNode.Enumeration.EnumIndex)
          WriteAttributeIf(Not OptimizeFileSize, "fullEnumName", GetFullTypeName(enumTreeNode.Enumeration.TypeFile, enumTreeNode.Enumeration.EnumName), writer)
          writer.WriteAttributeString("enumName", enumTreeNode.Enumeration.EnumName)
          writer.WriteAttributeString("min", enumTreeNode.TypeLimits.MinimumBase)
          writer.WriteAttributeString("max", enumTreeNode.TypeLimits.MaximumBase)

        Case NodeType.Array
          Dim arrayNode As ArrayTreeNode = node
          writer.WriteAttributeString("dim", arrayNode.ElementCount)
          ' ElementCount minus one picks the last element, so dim 4 reads Nodes.Item(3); every
          ' element is assumed to share that type.
          Dim innerNode As TreeNodeBase = node.Nodes.Item(arrayNode.ElementCount - 1)

          If TypeOf innerNode.NodeInfo Is ReferenceNodeInfo Then
            ' FIX for a reference inside a variable-length array: return the InnerTypeIndex because 
            ' there is no InnerRefTypeIndex attributes for this kind of array
            innerNode.NodeInfo.Type = NodeType.Reference
          End If

          writer.WriteAttributeString("innerType", innerNode.NodeInfo.Type.ToString)
          writer.WriteAttributeString("innerSize", innerNode.NodeInfo.Size)

          ' The recursion writes the last child's own details, such as a reference target or
          ' limits, as attributes of this same array element.
          WriteNodeTypeDetails(source, node.Nodes.Item(node.Nodes.Count - 1), writer)
          ' Returning here skips the scalar, name, comment and unit attributes for the array node
          ' itself.
          Exit Sub

        Case NodeType.BitField
          Dim bfTreeNode As BitFieldTreeNode = node

          writer.WriteAttributeString("bitSize", bfTreeNode.BitSize)
          writer.WriteAttributeString("bitOffset", bfTreeNode.BitOffset)
          ' Unsigned is the default, so only signed bit fields carry the attribute.
          WriteAttributeIf(bfTreeNode.Signed = True, "signed", "true", writer)

        Case NodeType.Struct
          Dim structTreeNode As StructureTreeNode = node
          writer.WriteAttributeString("field", structTreeNode.FieldCount)

        Case NodeType.Union
          Dim unionTreeNode As StructureTreeNode = node
          writer.WriteAttributeString("field", unionTreeNode.FieldCount)
      End Select

      ' Reference nodes never get limits or scale, even when their node class is scalar.
      If TypeOf node Is ScalarTreeNode AndAlso nodeInfo.Type <> NodeType.Reference Then
        Dim scalarNode As ScalarTreeNode = node
        ' Invariant culture keeps the decimal point fixed, so 1.5 is written "1.5" on every
        ' machine locale.
        writer.WriteAttributeString("min", scalarNode.AbsoluteMinimumBase.ToString(Globalization.NumberFormatInfo.InvariantInfo))
        writer.WriteAttributeString("max", scalarNode.AbsoluteMaximumBase.ToString(Globalization.NumberFormatInfo.InvariantInfo))

        ' Write 3 attributes only when the field has a scale
        ' and when the FieldDataType is not Float or Double
        ' Float or Double types are transmitted raw over the network
        ' and do not have any scale factors.
        If (nodeInfo.Type <> NodeType.Float AndAlso nodeInfo.Type <> NodeType.DoubleFloat) Then
          writer.WriteAttributeString("scaleA", scalarNode.Scale.ScaleA)
          writer.WriteAttributeString("scaleB", scalarNode.Scale.ScaleB)
          writer.WriteAttributeString("scaleC", scalarNode.Scale.ScaleC)
        End If

      End If

      ' Name
      If nodeInfo.LangNameIndex > 0 AndAlso Not OptimizeFileSize Then
        ' A scope of 0 is omitted, so a missing nameScope, commentScope or unitScope means 0.
        WriteAttributeIf(nodeInfo.LangNameScope <> 0, "nameScope", nodeInfo.LangNameScope, writer)
        writer.WriteAttributeString("nameId", nodeInfo.LangNameIndex)
      End If

      ' Comment
      If nodeInfo.LangCommentIndex > 0 AndAlso Not OptimizeFileSize Then
        WriteAttributeIf(nodeInfo.LangCommentScope <> 0, "commentScope", nodeInfo.LangCommentScope, writer)
        writer.WriteAttributeString("commentId", nodeInfo.LangCommentIndex)
      End If

      ' Unit
      If nodeInfo.LangUnitIndex > 0 Then
        WriteAttributeIf(nodeInfo.LangUnitScope <> 0, "unitScope", nodeInfo.LangUnitScope, writer)
        writer.WriteAttributeString("unitId", nodeInfo.LangUnitIndex)
      End If
    End Sub

#Region "Enumeration"
    ''' <summary>
    ''' Lists every enumeration in the type file under Enums; without a type file, no Enums element
    ''' is written at all.
    ''' </summary>
    Private Sub WriteDrfEnumerationElements(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal writer As XmlTextWriter)
      Dim typeDrfFile As TypeFile = DrfManager.GetFileFromProgramId(Of TypeFile)(fileScope, programId, False)
      If typeDrfFile Is Nothing Then Exit Sub

      writer.WriteStartElement("Enums")
      For Each enumeration As EnumerationInfo In typeDrfFile.GetAllEnumerations.Values
        WriteDrfEnumeration(enumeration, writer)
      Next
      writer.WriteEndElement()
    End Sub

    Private Sub WriteDrfEnumeration(ByVal enumeration As EnumerationInfo, ByVal writer As XmlTextWriter)
      writer.WriteStartElement("Enum")
      writer.WriteAttributeString("name", enumeration.EnumName)
      ' The id written here is the same index that enumIndex on type nodes points to.
      writer.WriteAttributeString("id", enumeration.EnumIndex)

      writer.WriteStartElement("Members")
      For Each memberIndex As Integer In enumeration.Members.Keys
        writer.WriteStartElement("Member")
        writer.WriteAttributeString("name", enumeration.Members(memberIndex).MemberName)
        ' The member index is the element's text, and its name is an attribute.
        writer.WriteValue(enumeration.Members(memberIndex).MemberIndex)
        writer.WriteEndElement()
      Next
      writer.WriteEndElement()

      writer.WriteEndElement()
    End Sub

#End Region
#End Region

#Region "FormatDefinitions"

    ''' <summary>
    ''' Same conditions as the type definition attributes, read from the format file.
    ''' </summary>
    Private Sub WriteDrfFormatDefinitionAttributes(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal writer As XmlTextWriter)
      Dim formatDrfFile As FormatFile = DrfManager.GetFileFromProgramId(Of FormatFile)(fileScope, programId, False)
      If formatDrfFile Is Nothing Then Exit Sub
      If Not OptimizeFileSize AndAlso GenerateOriginalFileAttribute Then writer.WriteAttributeString("originalFile", formatDrfFile.FilePath)
      If Not OptimizeFileSize AndAlso GenerateOriginalCrcAttribute Then writer.WriteAttributeString("originalCrc", BitConverter.ToUInt32(formatDrfFile.Crc32, 0).ToString("X8"))
    End Sub

    ''' <summary>
    ''' Format elements sit straight under FormatDefinitions: network variable types first, then
    ''' configuration property types.
    ''' </summary>
    Private Sub WriteDrfFormatElements(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal writer As XmlTextWriter)
      Dim formatDrfFile As FormatFile = DrfManager.GetFileFromProgramId(Of FormatFile)(fileScope, programId, False)
      If formatDrfFile Is Nothing Then Exit Sub

      For Each nvFormat As TypeFormatInfo In formatDrfFile.NetworkVariableTypes
        WriteTypeFormatElements(nvFormat, writer)
      Next
      For Each cptFormat As TypeFormatInfo In formatDrfFile.ConfigurationPropertyTypes
        WriteTypeFormatElements(cptFormat, writer)
      Next
    End Sub

    ''' <summary>
    ''' Writes one Formats element per type that the format file really defines; the others produce
    ''' no element.
    ''' </summary>
    Private Sub WriteTypeFormatElements(ByVal format As TypeFormatInfo, ByVal writer As XmlTextWriter)
      If Not format.ExistsInDrf Then Exit Sub

      writer.WriteStartElement("Formats")
      writer.WriteAttributeString("typeName", format.TypeName)
      ' Get the list of formats associated with the type
      Dim formatFile As FormatFile = DrfManager.GetFileFromProgramId(Of FormatFile)(format.Scope, format.ProgramId, True)
      ' The formats come from the file named by the format's own scope and program ID, which can
      ' be a different set from the one being written.
      Dim formats As List(Of String) = formatFile.GetFormatsFromType(format.FormatName)
      ' Make sure that the formats are ordered by formatName
      formats.Sort(Function(str1, str2) str1.Split(":"c)(0).CompareTo(str2.Split(":"c)(0)))
      ' Write all the associated formats
      For Each fmt As String In formats
        ' Splits "name:spec" at the first colon and drops the spaces after it, so "SI: %f" gives
        ' name "SI" and spec "%f". Entries without a colon do not match and are skipped.
        Dim m As Match = Regex.Match(fmt, "^(?<FormatName>[^:]*):(?:[\s]*)(?<FormatSpecifier>.*)\z")
        If m.Success Then
          writer.WriteStartElement("Format")
          writer.WriteAttributeString("name", m.Groups("FormatName").Value)
          writer.WriteAttributeString("spec", m.Groups("FormatSpecifier").Value)
          writer.WriteEndElement()
        End If
      Next
      writer.WriteEndElement()
    End Sub

#End Region

#Region "LanguageDefinitions"
    ''' <summary>
    ''' Same conditions as the type definition attributes, read from the language file.
    ''' </summary>
    Private Sub WriteDrfLanguageDefinitionAttributes(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal writer As XmlTextWriter)
      Dim langDrfFile As LanguageFile = DrfManager.GetFileFromProgramId(Of LanguageFile)(fileScope, programId, False)
      If langDrfFile Is Nothing Then Exit Sub

      If Not OptimizeFileSize AndAlso GenerateOriginalFileAttribute Then writer.WriteAttributeString("originalFile", langDrfFile.FilePath)
      If Not OptimizeFileSize AndAlso GenerateOriginalCrcAttribute Then writer.WriteAttributeString("originalCrc", BitConverter.ToUInt32(langDrfFile.Crc32, 0).ToString("X8"))
    End Sub

    ''' <summary>
    ''' The Strings element is always written, and stays empty when the set has no language file.
    ''' </summary>
    Private Sub WriteDrfLanguageElements(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal writer As XmlTextWriter)
      writer.WriteStartElement("Strings")
      WriteDefaultLanguageElements(fileScope, programId, writer)
      writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Picks which string ids to write and then writes each as a String element in ascending id
    ''' order.
    ''' </summary>
    Private Sub WriteDefaultLanguageElements(ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal writer As XmlTextWriter)
      Dim langDrfFile As LanguageFile = DrfManager.GetFileFromProgramId(Of LanguageFile)(fileScope, programId, False)
      If langDrfFile Is Nothing Then Exit Sub

      Dim langKeys As New List(Of Integer)

      'Find the language from the LanguageFile instance
      Dim defaultLanguage As DrfLanguageInfo = DrfLanguageManager.GetLanguageFromDrfLocal(langDrfFile.Local)
      'If the language is defined, just write the language "key" in thedrf file
      If (defaultLanguage IsNot Nothing) Then
        ' Without a recognized language for the file's locale, the lang attribute is simply left
        ' out.
        writer.WriteAttributeString("lang", defaultLanguage.Key)
      End If

      If Not OptimizeFileSize Then
        ' Normal mode keeps every string in the language file.
        For Each str As KeyValuePair(Of Integer, String) In langDrfFile.GetStrings
          If Not langKeys.Contains(str.Key) Then langKeys.Add(str.Key)
        Next
      Else
        ' Optimized mode keeps only ids used by unit mappings, by format conversions, and by node
        ' units that belong to this very scope and program ID. Strings owned by other sets are
        ' left to those sets.
        For Each mapping As LonUnitMapping In LonUnitMappingManager.Mappings
          If mapping.Scope <> fileScope OrElse mapping.ProgramId <> programId Then Continue For
          Dim stringIdMapping As LonStringIdUnitMapping = TryCast(mapping, LonStringIdUnitMapping)
          If stringIdMapping IsNot Nothing Then
            langKeys.Add(stringIdMapping.StringId)
          End If
        Next
        Dim formatDrfFile As FormatFile = DrfManager.GetFileFromProgramId(Of FormatFile)(fileScope, programId, False)
        If formatDrfFile IsNot Nothing Then
          For Each nvtFormatInfo As TypeFormatInfo In formatDrfFile.NetworkVariableTypes
            For Each rootConverter As RootFormatConversionInfo In nvtFormatInfo.FormatConverter.Formats.Values
              ' An index of 0 or less counts as no string and is skipped.
              If rootConverter.LanguageScope <> fileScope OrElse rootConverter.ProgramId <> programId Then Continue For
              If rootConverter.LanguageIndex > 0 AndAlso Not langKeys.Contains(rootConverter.LanguageIndex) Then
                langKeys.Add(rootConverter.LanguageIndex)
              End If
            Next
          Next
        End If
        Dim typeDrfFile As TypeFile = DrfManager.GetFileFromProgramId(Of TypeFile)(fileScope, programId, False)
        If typeDrfFile IsNot Nothing Then
          Dim allNodes As New List(Of TreeNodeBase)
          allNodes.AddRange(typeDrfFile(TypeTreeSource.NetworkVariable).Values)
          allNodes.AddRange(typeDrfFile(TypeTreeSource.ConfigurationProperty).Values)
          For Each rootNode As TreeNodeBase In allNodes
            ' Every node, not just the root, is checked, since units sit on leaf fields.
            For Each node As TreeNodeBase In GetAllNodes(rootNode)
              If node.NodeInfo.LangUnitScope <> fileScope OrElse node.NodeInfo.ProgramId <> programId Then Continue For
              If node.NodeInfo.LangUnitIndex > 0 AndAlso Not langKeys.Contains(node.NodeInfo.LangUnitIndex) Then
                langKeys.Add(node.NodeInfo.LangUnitIndex)
              End If
            Next
          Next
        End If
      End If

      ' Sorting fixes the output order, for example ids collected as 12, 3, 7 are written as 3, 7,
      ' 12.
      langKeys.Sort()
      For Each key As Integer In langKeys
        writer.WriteStartElement("String")
        writer.WriteAttributeString("id", key)
        writer.WriteValue(langDrfFile.GetString(key))
        writer.WriteEndElement()
      Next
    End Sub
#End Region

#End Region

#Region "General utility functions"

    ''' <summary>
    ''' The value is a String, so numeric and enum arguments from callers are converted implicitly
    ''' before writing.
    ''' </summary>
    Private Sub WriteAttributeIf(ByVal condition As Boolean,
                                 ByVal attributeName As String,
                                 ByVal value As String,
                                 ByVal writer As XmlTextWriter)
      If (condition = True) Then writer.WriteAttributeString(attributeName, value)
    End Sub

    ''' <summary>
    ''' Builds "#&lt;program id&gt;[&lt;scope&gt;].&lt;name&gt;" for a file with a program ID, and
    ''' just the name when the program ID is empty.
    ''' </summary>
    Private Function GetFullTypeName(ByVal file As DrfFile, ByVal typeName As String) As String
      Dim result As String = String.Empty
      If Not file.ProgramId.IsEmpty Then
        result = "#" & file.ProgramId.ToString(file.Scope) & "[" & file.Scope & "]."
      End If
      result = result & typeName
      Return result
    End Function

    ''' <summary>
    ''' Flattens a tree in pre-order: the node first, then each child's subtree in order.
    ''' </summary>
    Private Function GetAllNodes(ByVal node As TreeNodeBase) As List(Of TreeNodeBase)
      Dim result As New List(Of TreeNodeBase)
      result.Add(node)
      If node.HasChildren Then
        For Each subNode In node.Nodes
          result.AddRange(GetAllNodes(subNode))
        Next
      End If
      Return result
    End Function

#End Region

  End Class

#End Region

End Namespace
