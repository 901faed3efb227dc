' Converts the in-memory device interface model held by an XifManager to and from an XML source
' document whose root element is DeviceSource. WriteFirmwareXml first prepares the NV and CP
' tables, then writes the header, include-file settings, CP table, NV table, LonMark objects, nci
' variables, device CPs and message tags. ReadSourceXml clears the manager and reads the same
' sections back, starting with the NV and CP tables, which are dictionaries keyed by C file name.
' Every instance element points to its table entry through its cFileName attribute, so the tables
' must be filled before any instance is read. After reading, instances are indexed and matched
' against profile and type files from DrfManager, which fills in member numbers, service types and
' polled flags.
Imports System.Xml
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml

Namespace Lon.Xif
Public Class XmlFirmwareManager

    ''' <summary>
    ''' Element names for the instance sections (CPS/CP, NVS/NV) that hold the per-object values, as
    ''' opposed to the table definitions below.
    ''' </summary>
    Private Const CPGroup As String = "CPS"

    Private Const CPItem As String = "CP"

    Private Const NVGroup As String = "NVS"

    Private Const NVItem As String = "NV"

    ''' <summary>
    ''' CpDefinition and CPItem are both "CP", so the same element name is used inside CPTABLE,
    ''' nested inside an NVTABLE entry, and inside a CPS group; the parent path is what tells them
    ''' apart.
    ''' </summary>
    Private Const CpsDefinition As String = "CPTABLE"

    Private Const CpDefinition As String = "CP"

    Private Const NvsDefinition As String = "NVTABLE"

    Private Const NvDefinition As String = "NV"

    Private Const LMOGroup As String = "LMOS"

    Private Const LMOItem As String = "LMO"

    Private Const TAGGroup As String = "TAGS"

    Private Const TAGItem As String = "TAG"

    Private Const DeviceInterfaceGroup As String = "INTERFACES"

    Private Const DeviceInterfaceItem As String = "INTERFACE"

    ''' <summary>
    ''' Written as the root's usage attribute; nothing in the read path checks it.
    ''' </summary>
    Private Const Usage As String = "Xif,C,H"

    ''' <summary>
    ''' Root element name; ReadSourceXml selects the root by this name, so writer and reader must
    ''' agree on it.
    ''' </summary>
    Private Const XmlSourceName As String = "DeviceSource"

    ''' <summary>
    ''' Holds every table, list and builder that the read and write methods fill or serialize; all
    ''' state in this class lives here.
    ''' </summary>
    Public Property XifManager As XifManager

    Public Sub New(manager As XifManager)
        XifManager = manager
    End Sub

#Region "Cp Table"

    ''' <summary>
    ''' Writes one CP element per table entry. cFileName and alias are written first, and
    ''' WriteCpTable then adds the remaining attributes to the same open element.
    ''' </summary>
    Public Sub WriteCpsTable(writer As XmlTextWriter, items As IEnumerable(Of TableConfigurationProperty))
        Dim nvCount As Integer = 0
        writer.WriteStartElement(CpsDefinition)
        For Each item In items
            writer.WriteStartElement(CpDefinition)
            writer.WriteAttributeString("cFileName", item.CFileName)
            writer.WriteAttributeString("alias", item.Alias)
            WriteCpTable(writer, item)
            nvCount += 1
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' All output goes onto the element opened by the caller. The shared attribute and the flag
    ''' attributes come after Line.WriteXml, so that call must leave the element open for more
    ''' attributes, or the writer will reject them.
    ''' </summary>
    Private Sub WriteCpTable(writer As XmlTextWriter, item As TableConfigurationProperty)
        Tools.WriteXmlAttribute(writer, "typeName", item.FormatName)
        ' Marks fields 0 and 1 of the line as unavailable before it is serialized. This changes
        ' the item's line state and is not undone afterwards.
        item.Line.SetFieldsAvailabilities(New Integer() {0, 1}, False)
        item.Line.WriteXml(writer)
        If item.Shared Then
            Tools.WriteXmlAttribute(writer, "shared", "true")
        End If
        WriteCpFlag(writer, item)
    End Sub

    ''' <summary>
    ''' Rebuilds CpTable from CPTABLE/CP. The running count is passed as the fallback sort key, so
    ''' the third entry without a sortKey gets "0002". Any failure, including one from adding to the
    ''' table, is rethrown with the node's XML, and the rest of the table is not read.
    ''' </summary>
    Public Sub ReadCpsTable(root As XmlElement)
        Dim nvCount As Integer = 0
        Dim cpNodes As XmlNodeList
        XifManager.CpTable.Clear()
        cpNodes = root.SelectNodes(String.Format("{0}/{1}", CpsDefinition, CpDefinition))
        For Each cpNode As XmlElement In cpNodes
            Try
                Dim configurationProperty As TableConfigurationProperty = ReadCpTable(cpNode, nvCount)
                XifManager.CpTable.Add(configurationProperty.CFileName, configurationProperty)
                nvCount += 1
            Catch ex As Exception
                Throw New Exception(String.Format("An error occurred while reading cp table for the node '{0}'. The error was:", cpNode.OuterXml), ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds a table CP from one element. The line is read first, then the type is resolved, and
    ''' then the sort key, shared flag, elements, value, flags and alias are applied. InitializeData
    ''' runs only after all of these are set. The same method reads CPs nested in NV table entries
    ''' and nci CPs, both with key 0.
    ''' </summary>
    Public Function ReadCpTable(item As XmlElement, key As Integer) As TableConfigurationProperty
        Dim configurationProperty As TableConfigurationProperty
        Dim typeName As String
        Dim sortKey As String
        ' Each table CP gets a fresh line whose link attribute ties it to
        ' ConfigurationPropertyDimension; ReadXml below fills its fields from the element's
        ' attributes.
        configurationProperty = New TableConfigurationProperty(New LineType(New LinkTypeAttribute(0, "Config", GetType(ConfigurationPropertyDimension))))
        configurationProperty.Line.ReadXml(item)
        configurationProperty.File = XifManager.XifFile

        ' An unknown or short typeName leaves the type unset without an error, because SetTypeInfo
        ' just returns False.
        typeName = Tools.ReadXmlAttribute(item, "typeName", "")
        If Not String.IsNullOrEmpty(typeName) Then
            SetTypeInfo(typeName, configurationProperty)
        End If

        ' cFileName becomes the CpTable key. A missing attribute gives an empty key.
        configurationProperty.CFileName = Tools.ReadXmlAttribute(item, "cFileName", "")

        ' A non-numeric sortKey falls back to the ordinal. For example, key 5 with sortKey "x"
        ' gives "0005", and sortKey "12" gives "0012".
        sortKey = Tools.ReadXmlAttribute(item, "sortKey", key)
        If Not IsNumeric(sortKey) Then
            sortKey = key
        End If
        configurationProperty.SortValue = CInt(sortKey).ToString("0000")
        ' Unlike the other boolean reads in this class, shared is compared case-insensitively, so
        ' "True" is accepted.
        configurationProperty.Shared = Tools.ReadXmlAttribute(item, "shared", "false").ToLower = "true"
        configurationProperty.File = XifManager.XifFile
        ' Creates the per-index elements before any element values are read, because
        ' ReadConfigurationPropertyElements indexes into cp.Elements.
        AddCpElements(configurationProperty)
        If configurationProperty.Dimension > 1 Then
            ReadConfigurationPropertyElements(item, configurationProperty)
        Else
            ' rawValue wins. value is only applied when rawValue is absent or setting it through
            ' reflection failed.
            If Not SetValueIfNoNull(Of String)(configurationProperty, "RawValue", Tools.ReadXmlAttribute(item, "rawValue", "")) Then
                SetValueIfNoNull(Of String)(configurationProperty, "Value", Tools.ReadXmlAttribute(item, "value", ""))
            End If
        End If
        ReadCpFlag(item, configurationProperty)
        SetValueIfNoNull(Of String)(configurationProperty, "Alias", Tools.ReadXmlAttribute(item, "alias", ""))
        configurationProperty.InitializeData()
        ' Name falls back to the resolved format name when the element has no name attribute.
        configurationProperty.Name = Tools.ReadXmlAttribute(item, "name", configurationProperty.FormatName)
        Return configurationProperty
    End Function

    ''' <summary>
    ''' For a CP with Dimension 3, creates three elements (indices 0 to 2). Each shares the parent's
    ''' line and starts with the parent's RawValue. Scalar CPs (Dimension 0 or 1) keep their element
    ''' list untouched.
    ''' </summary>
    Private Sub AddCpElements(item As ConfigurationProperty)
        If item.Dimension <= 1 Then
            Exit Sub
        End If
        Dim element As ConfigurationProperty
        item.Elements.Clear()
        For index As Integer = 0 To item.Dimension - 1
            element = New ConfigurationProperty(CType(item.Line, LineType))
            element.RawValue = item.RawValue
            item.Elements.Add(element)
        Next

    End Sub

#End Region

#Region "Nv Table"

    ''' <summary>
    ''' Writes one NV element per table entry. Attributes must all be written before the optional
    ''' nested CP child, because an XML writer cannot add attributes once child content has started.
    ''' </summary>
    Public Sub WriteNvTable(writer As XmlTextWriter, items As IEnumerable(Of TableNetworkVariable))
        Dim dictionnary As Dictionary(Of Integer, Integer())
        Dim nvCount As Integer = 0
        dictionnary = GetDisableNvTableFieldIndex()
        writer.WriteStartElement(NvsDefinition)
        For Each item In items
            writer.WriteStartElement(NvDefinition)
            ' Disables the table-specific fields listed by GetDisableNvTableFieldIndex on each
            ' item's lines before serializing. The change stays on the item.
            item.Lines.SetFieldsAvailabilities(dictionnary, False)
            Tools.WriteXmlAttribute(writer, "cFileName", item.CFileName)
            Tools.WriteXmlAttribute(writer, "typeName", item.FormatName)
            ' The profile name is looked up from the profile files by the NV's LonMark object type
            ' index. When no match exists, an empty attribute is written, which makes ReadNvTable
            ' log a warning later.
            Tools.WriteXmlAttribute(writer, "ptfName", GetPtfName(item, item.LonMarkObjectTypeIndex))
            WriteNvLength(writer, item)
            item.Lines.WriteXml(writer)
            If item.DefaultValueFormat IsNot Nothing Then
                Tools.WriteXmlAttribute(writer, "defaultValueTypeName", item.DefaultValueFormat.FormatName)
            End If
            Tools.WriteXmlAttribute(writer, "array", item.Array)
            ' NVs backed by a configuration property carry their CP table definition as a nested
            ' CP element. ReadNvTable reads it back from the same child.
            If item.IsConfigurationProperty Then
                writer.WriteStartElement(CpDefinition)
                WriteCpTable(writer, TryCast(item.ConfigurationProperty, TableConfigurationProperty))
                writer.WriteEndElement()
            End If
            writer.WriteEndElement()
            nvCount += 1
        Next
        writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' length is the byte size of the NV's root type. maxLength is the value of the configuration
    ''' property with TypeIndex 255 found among the NV's instances, or that same size when no such
    ''' CP exists.
    ''' </summary>
    Private Sub WriteNvLength(writer As XmlTextWriter, nv As TableNetworkVariable)
        Tools.WriteXmlAttribute(writer, "length", nv.Format.TypeRootNode.NodeInfo.Size)

        Dim cp As ConfigurationProperty
        cp = Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(nv, String.Format("Items/ConfigurationProperties:TypeIndex={0}", 255))
        If cp Is Nothing Then
            Tools.WriteXmlAttribute(writer, "maxLength", nv.Format.TypeRootNode.NodeInfo.Size)
        Else
            Tools.WriteXmlAttribute(writer, "maxLength", cp.Value)
        End If
    End Sub

    Private Function GetDisableNvTableFieldIndex() As Dictionary(Of Integer, Integer())
        Dim result As Dictionary(Of Integer, Integer())
        result = New Dictionary(Of Integer, Integer())
        result.Add(0, New Integer() {1})
        result.Add(2, New Integer() {0})
        result.Add(3, New Integer() {1, 0})
        Return result
    End Function

    ''' <summary>
    ''' Returns the profile name for a table NV or CP. Profile files come from the device's program
    ''' ID when the value is manufacturer-assigned, and from the empty ID otherwise. Only LonMark
    ''' objects whose TypeIndex equals typeIndex are searched, and the first match wins. An empty
    ''' string means nothing matched.
    ''' </summary>
    Private Function GetPtfName(value As NetworkVariable, typeIndex As Integer) As String
        If value.IsConfigurationProperty Then
            For Each profileFile As ProfileFile In DrfManager.GetAllFiles(Of ProfileFile)(IIf(value.ManufacturerAssigned, XifManager.XifFile.ProgramId, ProgramIdInfo.Empty))
                For Each lon As ProfileLonMarkObject In profileFile.LonMarkObjects.Values
                    If lon.TypeIndex = typeIndex Then
                        For Each configurationProperty As ProfileConfigurationProperty In lon.ConfigurationProperties
                            ' CP matching tries four rules in order: the same format name; a
                            ' reference type whose first child type has that name; equivalent
                            ' format names; and equivalent names.
                            If value.FormatName = configurationProperty.FormatName Then
                                Return configurationProperty.Name
                            ElseIf configurationProperty.Format.TypeRootNode.NodeInfo.Type = NodeType.Reference AndAlso configurationProperty.Format.TypeRootNode.Nodes(0).Format.TypeName = value.FormatName Then
                                Return configurationProperty.Name
                            ElseIf IsTypeNameEquivalent(configurationProperty.FormatName, value.FormatName) Then
                                Return configurationProperty.Name
                            ElseIf IsTypeNameEquivalent(configurationProperty.Name, value.Name) Then
                                Return configurationProperty.Name
                            End If
                        Next
                    End If
                Next
            Next
        Else
            For Each profileFile As ProfileFile In DrfManager.GetAllFiles(Of ProfileFile)(IIf(value.ManufacturerAssigned, XifManager.XifFile.ProgramId, ProgramIdInfo.Empty))
                For Each lon As ProfileLonMarkObject In profileFile.LonMarkObjects.Values
                    If lon.TypeIndex = typeIndex Then
                        For Each nv As ProfileNetworkVariable In lon.NetworkVariables
                            ' For plain NVs, the profile entry is matched on member number alone.
                            If nv.MemberNumber = value.LonMarkMemberNumber Then
                                Return nv.Name
                            End If
                        Next
                    End If
                Next
            Next
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Two names match if replacing "pnt" with "point" in either one makes them equal (for example
    ''' "abc_pnt" and "abc_point"). They also match if they agree from the fifth character on, so
    ''' "abcdtemp" and "wxyztemp" are equivalent. Names of four characters or fewer can only match
    ''' by the first rule.
    ''' </summary>
    Private Function IsTypeNameEquivalent(name1 As String, name2 As String) As Boolean
        If name1.Replace("pnt", "point") = name2 OrElse name2.Replace("pnt", "point") = name1 Then
            Return True
        End If
        Return (name1.Length > 4 AndAlso name2.Length > 4 AndAlso name1.Substring(4) = name2.Substring(4))
    End Function

    ''' <summary>
    ''' Rebuilds NvTable from NVTABLE/NV. The running count is passed as key, becoming both the
    ''' entry's Index and its default SortKey. Errors are wrapped with the failing node's XML and
    ''' stop the read.
    ''' </summary>
    Public Sub ReadNvsTable(root As XmlElement)
        Dim nvCount As Integer = 0
        Dim nvNodes As XmlNodeList
        XifManager.NvTable.Clear()
        nvNodes = root.SelectNodes($"{NvsDefinition}/{NvDefinition}")
        For Each nvNode As XmlElement In nvNodes
            Try
                Dim networkVariable As TableNetworkVariable = ReadNvTable(nvNode, nvCount)
                XifManager.NvTable.Add(networkVariable.CFileName, networkVariable)
                nvCount += 1
            Catch ex As Exception
                Throw New Exception(String.Format("An error occurred while reading nv table for the node '{0}'. The error was:", nvNode.OuterXml), ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds a table NV. Lines are read first, because the name, member number and
    ''' configuration-property flag they supply drive every later step. The format is set before
    ''' length and maxLength, because their defaults come from the format's size.
    ''' </summary>
    Private Function ReadNvTable(item As XmlElement, key As Integer) As TableNetworkVariable
        Dim networkVariable As TableNetworkVariable
        Dim typeName As String
        Dim fptName As String
        networkVariable = New TableNetworkVariable(New Lines(GetType(VariableLines)))
        networkVariable.Lines.ReadXml(item)
        ' The programmatic name starts as the name read from the lines.
        networkVariable.ProgrammaticName = networkVariable.Name
        ' Records whether the XML supplied a service type. CheckNvFunctionProfileTemplate only
        ' fills the service type from the profile when this is False.
        networkVariable.ServiceTypeLoaded = Tools.XmlAttributeExists(item, VariableConfiguration.ServiceType.ToString, True)
        typeName = Tools.ReadXmlAttribute(item, "typeName", "")
        If Not String.IsNullOrEmpty(typeName) Then
            SetTypeInfo(typeName, networkVariable)
        End If
        networkVariable.SortKey = Tools.ReadXmlAttribute(item, "sortKey", key)
        ' The table key defaults to the NV's own name when cFileName is missing.
        networkVariable.CFileName = Tools.ReadXmlAttribute(item, "cFileName", networkVariable.Name)
        networkVariable.Index = key


        fptName = Tools.ReadXmlAttribute(item, "ptfName", "")
        networkVariable.FptName = fptName
        If String.IsNullOrEmpty(fptName) Then
            ErrorManager.LogMessage($"The nv '{networkVariable.Name}' doesn't have a fptName in Xml!", "Warning", MessageSeverity.Warning)
        End If
        ' A member number of zero or less is filled from the first profile NV whose name matches
        ' the profile name, ignoring case.
        If Not String.IsNullOrEmpty(fptName) AndAlso networkVariable.LonMarkMemberNumber <= 0 Then
            SetNvMemberNumer(fptName, networkVariable)
        End If
        If networkVariable.IsConfigurationProperty Then
            ' The nested CP is read with key 0 and then given the NV's C file name. This lets
            ' GetConfigurationProperty find it through NvTable under the same key.
            networkVariable.ConfigurationProperty = ReadCpTable(item.SelectSingleNode(CpDefinition), 0)
            CType(networkVariable.ConfigurationProperty, TableConfigurationProperty).CFileName = networkVariable.CFileName
        End If

        ' A missing array attribute gives the Integer 0, whose text "0" is not empty, so Array is
        ' always assigned, to 0 when absent.
        SetValueIfNoNull(Of Integer)(networkVariable, "Array", Tools.ReadXmlAttribute(item, "array", 0))

        networkVariable.SetFormat()
        networkVariable.Length = Tools.ReadXmlAttribute(item, "length", networkVariable.Format.TypeRootNode.NodeInfo.Size)
        networkVariable.MaxLength = Tools.ReadXmlAttribute(item, "maxLength", networkVariable.Format.TypeRootNode.NodeInfo.Size)
        If Not SetValueIfNoNull(Of String)(networkVariable, "RawValue", Tools.ReadXmlAttribute(item, "rawValue", "")) Then
            SetValueIfNoNull(Of String)(networkVariable, "Value", Tools.ReadXmlAttribute(item, "value", ""))
        End If
        typeName = Tools.ReadXmlAttribute(item, "defaultValueTypeName", "")
        If Not String.IsNullOrEmpty(typeName) Then
            SetNvDefaultValueType(typeName, networkVariable)
        End If
        ' For NVs with a changeable type, the default-value type is forced to have the same size
        ' as MaxLength. For example, with MaxLength 4 and a 2-byte default type, the first
        ' standard NV type of size 4 replaces it. Without a default type, the NV's own format is
        ' cloned when its size already equals MaxLength.
        If networkVariable.ChangeableType Then
            If networkVariable.DefaultValueFormat IsNot Nothing Then
                If networkVariable.DefaultValueFormat.TypeRootNode.NodeInfo.Size <> networkVariable.MaxLength Then
                    networkVariable.DefaultValueFormat = GetDefaultValueTypeByLength(networkVariable.MaxLength, ProgramIdInfo.Empty, FileScope.Standard, TypeTreeSource.NetworkVariable)
                End If
            Else
                If networkVariable.Format IsNot Nothing AndAlso networkVariable.Format.TypeRootNode.NodeInfo.Size = networkVariable.MaxLength Then
                    networkVariable.DefaultValueFormat = networkVariable.Format.Clone()
                Else
                    networkVariable.DefaultValueFormat = GetDefaultValueTypeByLength(networkVariable.MaxLength, ProgramIdInfo.Empty, FileScope.Standard, TypeTreeSource.NetworkVariable)
                End If
            End If
            ' The lookup by length may find nothing. This is only an error when the NV carries a
            ' value that would need that type.
            If networkVariable.DefaultValueFormat Is Nothing AndAlso (Not String.IsNullOrEmpty(networkVariable.RawValue) OrElse networkVariable.Value IsNot Nothing) Then
                Throw New Exception(String.Format("The nv {0}'s 'defaultValueTypeName' was not found or invalid in Xml!", networkVariable.CFileName))
            End If
        End If
        Return networkVariable
    End Function

    ''' <summary>
    ''' Sets a property by name through reflection and reports whether it was set. Nothing, or a
    ''' value whose text is empty, returns False without touching the property. Any failure, such as
    ''' a missing property or a failed setter, is swallowed and also returns False. Callers use the
    ''' result to fall back from RawValue to Value.
    ''' </summary>
    Private Function SetValueIfNoNull(Of T)(owner As Object, propertyName As String, value As T) As Boolean
        If value Is Nothing OrElse String.IsNullOrEmpty(value.ToString()) Then

            Exit Function
        End If

        ' NonPublic is included so setters that are not public can also be reached.
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty
        Try
            owner.GetType().InvokeMember(propertyName, flags, Nothing, owner, New Object() {value})
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Includes Files"

    ''' <summary>
    ''' Writes the CHFile section: two header-file groups, the file-type enum, the file directory
    ''' and the H-file parameters. ReadCHFiles reads each part by element name, so the order here is
    ''' not needed for reading.
    ''' </summary>
    Public Function WriteIncludesFiles(writer As XmlTextWriter, file As ShortStackDevBuilder) As Boolean
        writer.WriteStartElement("CHFile")
        WriteHFiles(writer, file.GlobalCHeaderFiles, file.LocalCHeaderFiles, "HFilesInCFile")
        WriteHFiles(writer, file.GlobalHHeaderFiles, file.LocalHHeaderFiles, "HFilesInHFile")
        WriteFileTypes(writer)
        WriteFileDirectory(writer)
        WriteHFileLine(writer)
        writer.WriteEndElement()
    End Function

    ''' <summary>
    ''' Joins each list into one comma-separated files attribute. For example, global {"a.h", "b.h"}
    ''' gives files="a.h,b.h" global="true", and the local list gets a second HFile without the
    ''' global attribute. An empty list writes no HFile, but the group element is always written.
    ''' </summary>
    Private Sub WriteHFiles(writer As XmlTextWriter, globalList As List(Of String), localList As List(Of String), groupName As String)
        Dim fileList As String
        fileList = String.Empty
        writer.WriteStartElement(groupName)
        For Each item As String In globalList
            fileList &= IIf(String.IsNullOrEmpty(fileList), "", ",") & item
        Next
        If Not String.IsNullOrEmpty(fileList) Then
            writer.WriteStartElement("HFile")
            Tools.WriteXmlAttribute(writer, "files", fileList)
            Tools.WriteXmlAttribute(writer, "global", "true")
            writer.WriteEndElement()
            fileList = String.Empty
        End If
        For Each item As String In localList
            fileList &= IIf(String.IsNullOrEmpty(fileList), "", ",") & item
        Next
        If Not String.IsNullOrEmpty(fileList) Then
            writer.WriteStartElement("HFile")
            Tools.WriteXmlAttribute(writer, "files", fileList)
            writer.WriteEndElement()
        End If
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Expects the CHFile element. Each header-group read is wrapped so the error names which group
    ''' failed. File types are read before the directory, because GetFileDefArray translates numeric
    ''' file types through the freshly read type table.
    ''' </summary>
    Public Sub ReadCHFiles(root As XmlElement)
        Try
            ReadHFiles(root, XifManager.ShortStackDevBuilder.GlobalCHeaderFiles, XifManager.ShortStackDevBuilder.LocalCHeaderFiles, "HFilesInCFile")
        Catch ex As Exception
            Throw New Exception(String.Format("An error occurred while reading H files in C file. The error was:"), ex)
        End Try
        Try
            ReadHFiles(root, XifManager.ShortStackDevBuilder.GlobalHHeaderFiles, XifManager.ShortStackDevBuilder.LocalHHeaderFiles, "HFilesInHFile")
        Catch ex As Exception
            Throw New Exception(String.Format("An error occurred while reading H files in H file. The error was:"), ex)
        End Try
        ReadFileTypes(root)
        ReadFileDirectory(root)
        ReadHFileLine(root)

    End Sub

    ''' <summary>
    ''' Adds to the existing lists rather than replacing them, and skips names already present. Only
    ''' an exact, lower-case global="true" marks a group as global. Empty entries are dropped, so
    ''' "a.h,,b.h" adds two files.
    ''' </summary>
    Private Sub ReadHFiles(root As XmlElement, globalList As List(Of String), localList As List(Of String), groupName As String)
        Dim fileList As String
        Dim isGlobal As Boolean
        Dim nodes As XmlNodeList
        nodes = root.SelectNodes($"{groupName}/HFile")
        For Each node As XmlElement In nodes
            fileList = Tools.ReadXmlAttribute(node, "files", "")
            isGlobal = Tools.ReadXmlAttribute(node, "global", "false") = "true"
            If String.IsNullOrEmpty(fileList) Then
                Continue For
            End If
            For Each item As String In fileList.Split(",")
                If String.IsNullOrEmpty(item) Then
                    Continue For
                End If
                If isGlobal Then
                    AddElementToList(item, globalList)
                Else
                    AddElementToList(item, localList)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' The existing directory is cleared only when the XML has at least one File entry; otherwise
    ''' the builder keeps its current directory.
    ''' </summary>
    Private Sub ReadFileDirectory(root As XmlElement)
        Dim nodes As XmlNodeList
        nodes = root.SelectNodes("LonFileDirectory/File")
        If nodes IsNot Nothing AndAlso nodes.Count > 0 Then
            XifManager.ShortStackDevBuilder.FileDirectory.Clear()
            For Each item As XmlElement In nodes
                XifManager.ShortStackDevBuilder.FileDirectory.Add(GetFileDefArray(item))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each Enum becomes a key/name pair. The key defaults to its 1-based position, so a third Enum
    ''' without a value attribute gets key 3. As with the directory, existing types are cleared only
    ''' when at least one Enum is present.
    ''' </summary>
    Private Sub ReadFileTypes(root As XmlElement)
        Dim nodes As XmlNodeList
        Dim itemValue As Integer
        nodes = root.SelectNodes("LonFileType/Enum")
        itemValue = 1
        If nodes IsNot Nothing AndAlso nodes.Count > 0 Then
            XifManager.ShortStackDevBuilder.FileTypes.Clear()
            For Each item As XmlElement In nodes
                XifManager.ShortStackDevBuilder.FileTypes.Add(Tools.ReadXmlAttribute(item, "value", itemValue), Tools.ReadXmlAttribute(item, "name", ""))
                itemValue += 1
            Next
        End If
    End Sub

    Private Sub WriteFileTypes(writer As XmlTextWriter)
        writer.WriteStartElement("LonFileType")
        For Each typeId In XifManager.ShortStackDevBuilder.FileTypes.Keys
            writer.WriteStartElement("Enum")
            Tools.WriteXmlAttribute(writer, "name", XifManager.ShortStackDevBuilder.FileTypes(typeId))
            Tools.WriteXmlAttribute(writer, "value", typeId)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Each directory entry is a four-string array in the order name, size text, file type,
    ''' address. GetFileDefArray produces the same layout.
    ''' </summary>
    Private Sub WriteFileDirectory(writer As XmlTextWriter)
        writer.WriteStartElement("LonFileDirectory")
        For Each item As String() In XifManager.ShortStackDevBuilder.FileDirectory
            writer.WriteStartElement("File")
            Tools.WriteXmlAttribute(writer, "name", item(0))
            Tools.WriteXmlAttribute(writer, "sizeString", item(1))
            Tools.WriteXmlAttribute(writer, "fileType", item(2))
            Tools.WriteXmlAttribute(writer, "address", item(3))
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' New String(3) creates four slots, indices 0 to 3. A numeric fileType is replaced by the name
    ''' registered under that key in FileTypes; non-numeric text is kept as is. Because the stored
    ''' value is the name, writing it back emits the name rather than the number.
    ''' </summary>
    Private Function GetFileDefArray(item As XmlElement) As String()
        Dim values As String()
        Dim typeId As String
        values = New String(3) {}
        typeId = Tools.ReadXmlAttribute(item, "fileType", "")
        If IsNumeric(typeId) Then
            typeId = XifManager.ShortStackDevBuilder.FileTypes.Item(CInt(typeId))
        End If
        values(0) = Tools.ReadXmlAttribute(item, "name", "")
        values(1) = Tools.ReadXmlAttribute(item, "sizeString", "")
        values(2) = typeId
        values(3) = Tools.ReadXmlAttribute(item, "address", "")
        Return values
    End Function

    ''' <summary>
    ''' Prevents duplicates; the comparison is case-sensitive.
    ''' </summary>
    Private Sub AddElementToList(name As String, list As List(Of String))
        If Not list.Contains(name) Then
            list.Add(name)
        End If
    End Sub


#End Region

#Region "Function Profile Template"

    ''' <summary>
    ''' Searches the profile files for the device's program ID first, then those for the empty ID.
    ''' The first profile NV whose name equals the given name, ignoring case, supplies the member
    ''' number.
    ''' </summary>
    Private Function SetNvMemberNumer(name As String, owner As NetworkVariable) As Boolean
        If String.IsNullOrEmpty(name) Then
            Return False
        End If
        For Each programId In {XifManager.XifFile.ProgramId, ProgramIdInfo.Empty}
            For Each file As ProfileFile In DrfManager.GetAllFiles(Of ProfileFile)(programId)
                For Each lon As ProfileLonMarkObject In file.LonMarkObjects.Values
                    For Each nv As ProfileNetworkVariable In lon.NetworkVariables
                        If nv.Name.ToLower.Equals(name.ToLower) Then
                            owner.LonMarkMemberNumber = nv.MemberNumber
                            Return True
                        End If
                    Next
                Next
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Resolves a type name into format info. The first letter decides the source: "s" (any case)
    ''' means the standard scope under the empty program ID; anything else means the four
    ''' manufacturer scopes, most specific first, under the device's program ID. The second letter
    ''' "n" selects the NV type tree, otherwise the CP tree. Names of four characters or fewer
    ''' return Nothing.
    ''' </summary>
    Private Function GetTypeInfo(name As String) As TypeFormatInfo
        If name.Length <= 4 Then
            Return Nothing
        End If
        Dim programId As ProgramIdInfo
        Dim treeSource As TypeTreeSource
        Dim scope As FileScope()
        programId = IIf(name.ToLower.Substring(0, 1) = "s", ProgramIdInfo.Empty, XifManager.XifFile.ProgramId)
        treeSource = IIf(name.ToLower.Substring(1, 1) = "n", TypeTreeSource.NetworkVariable, TypeTreeSource.ConfigurationProperty)
        ' For example, "snxyz" is searched only in the standard NV tree, while "uqxyz" is searched
        ' in the CP trees of all four manufacturer scopes.
        scope = IIf(name.ToLower.Substring(0, 1) = "s", New FileScope() {FileScope.Standard}, New FileScope() {FileScope.ManufacturerDeviceClassSubclassAndModel, FileScope.ManufacturerDeviceClassAndSubclass, FileScope.ManufacturerAndDeviceClass, FileScope.Manufacturer})
        For Each item As FileScope In scope
            Dim typeFile As TypeFile = Nothing
            Try
                ' A scope whose type file cannot be fetched is skipped rather than failing the
                ' lookup.
                typeFile = DrfManager.GetFileFromProgramId(Of TypeFile)(item, programId, True)
            Catch ex As Exception
                Continue For
            End Try
            For Each typeNode As TreeNodeBase In typeFile(treeSource).Values
                If typeNode.Name.ToLower.Equals(name.ToLower) Then
                    ' The returned info carries the scope where the name was found, so later
                    ' matches on TypeIndex and TypeScope use that scope.
                    Return New TypeFormatInfo(typeNode.NodeInfo.TypeIndex, item, programId, treeSource)
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the resolved type's scope, index and format to the owner. Network variables also get
    ''' the type's program ID. Any owner that is not a NetworkVariable is cast to
    ''' ConfigurationProperty. Returns False, with the owner unchanged, when the name cannot be
    ''' resolved.
    ''' </summary>
    Private Function SetTypeInfo(name As String, owner As Object) As Boolean
        Dim typeInfo As TypeFormatInfo
        typeInfo = GetTypeInfo(name)
        If typeInfo Is Nothing Then
            Return False
        End If
        If TypeOf owner Is NetworkVariable Then
            CType(owner, NetworkVariable).TypeScope = typeInfo.Scope
            CType(owner, NetworkVariable).TypeIndex = typeInfo.TypeRootNode.NodeInfo.TypeIndex
            CType(owner, NetworkVariable).TypeProgramId = typeInfo.TypeRootNode.NodeInfo.ProgramId.ToString()
            CType(owner, NetworkVariable).Format = typeInfo
        Else
            CType(owner, ConfigurationProperty).TypeScope = typeInfo.Scope
            CType(owner, ConfigurationProperty).TypeIndex = typeInfo.TypeRootNode.NodeInfo.TypeIndex
            CType(owner, ConfigurationProperty).Format = typeInfo
        End If
        Return True
    End Function

    ''' <summary>
    ''' Assigns Nothing when the name does not resolve. ReadNvTable's changeable-type handling can
    ''' then pick a type by length.
    ''' </summary>
    Private Sub SetNvDefaultValueType(name As String, nv As TableNetworkVariable)
        nv.DefaultValueFormat = GetTypeInfo(name)
    End Sub

#End Region

#Region "Network Variables"

    Public Sub WriteNetworkVariables(writer As XmlTextWriter, list As IEnumerable(Of NetworkVariable))
        writer.WriteStartElement(NVGroup)
        For Each item As NetworkVariable In list
            WriteNetworkVariable(writer, item)
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes the C file name of the instance's table, so Table must be set; ReadNetworkVariable
    ''' uses it to find the table entry again. A missing value is written as an empty attribute. A
    ''' CPS child is only written when the instance has CPs.
    ''' </summary>
    Public Sub WriteNetworkVariable(writer As XmlTextWriter, item As NetworkVariable)
        writer.WriteStartElement(NVItem)
        Tools.WriteXmlAttribute(writer, "cFileName", item.Table.CFileName)
        Tools.WriteXmlAttribute(writer, "name", item.Name)
        If item.Value IsNot Nothing Then
            Tools.WriteXmlAttribute(writer, "value", item.Value.ToString())
        Else
            Tools.WriteXmlAttribute(writer, "value", "")
        End If
        If item.ConfigurationProperties.Count > 0 Then
            WriteConfigurationProperties(writer, item.ConfigurationProperties)
        End If
        writer.WriteEndElement()
    End Sub

    Public Sub ReadNetworkVariables(root As XmlElement, list As List(Of NetworkVariable), parent As Object)
        Dim nodes As XmlNodeList
        nodes = root.SelectNodes($"{NVGroup}/{NVItem}")
        For Each node As XmlElement In nodes
            Try
                ReadNetworkVariable(node, list, parent)
            Catch ex As Exception
                Throw New Exception(String.Format("An error occurred while reading the nv for the node '{0}'. The error was:", node.OuterXml), ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Creates an NV instance from its table entry and applies the element's values. The instance
    ''' is registered in the table's Items before its values are set, so it counts as a child of
    ''' that table even if a later step throws.
    ''' </summary>
    Public Sub ReadNetworkVariable(item As XmlElement, list As List(Of NetworkVariable), parent As Object)
        Dim networkVariable As NetworkVariable
        Dim fileName As String
        Dim name As String
        name = Tools.ReadXmlAttribute(item, "name", "")
        fileName = Tools.ReadXmlAttribute(item, "cFileName", "")
        Dim table As TableNetworkVariable = Nothing
        ' An instance whose cFileName has no NV table entry cannot be built, so reading stops
        ' here.
        If Not XifManager.NvTable.ContainsKey(fileName) Then
            Throw New Exception(String.Format("The nv '{0}' is not included in the nv table.", name))
        End If
        table = XifManager.NvTable.Item(fileName)
        networkVariable = table.GetInstance()
        table.Items.Add(networkVariable)
        SetValueIfNoNull(Of String)(networkVariable, "Name", Tools.ReadXmlAttribute(item, "name", ""))
        If Not SetValueIfNoNull(Of String)(networkVariable, "RawValue", Tools.ReadXmlAttribute(item, "rawValue", "")) Then
            SetValueIfNoNull(Of String)(networkVariable, "Value", Tools.ReadXmlAttribute(item, "value", ""))
        End If

        ' CP-backed NVs keep the member number from their instance. For the others, a missing
        ' lonMarkObjectMemberNumber falls back to the table's member number.
        If Not networkVariable.IsConfigurationProperty Then
            SetValueIfNoNull(Of Integer)(networkVariable, "LonMarkMemberNumber", Tools.ReadXmlAttribute(item, "lonMarkObjectMemberNumber", table.LonMarkMemberNumber))
        End If

        ' A plain value, with no raw value, is checked by assigning it to the type tree. A value
        ' the type rejects aborts the read with the NV name and value.
        If networkVariable.Format IsNot Nothing AndAlso String.IsNullOrEmpty(networkVariable.RawValue) AndAlso Not String.IsNullOrEmpty(networkVariable.Value) Then
            Try
                networkVariable.Format.TypeRootNode.Value = networkVariable.Value
            Catch ex As Exception
                Throw New Exception(String.Format("The nv '{0}' has an invalid value {1}.", name, networkVariable.Value), ex)
            End Try

        End If
        networkVariable.Parent = parent
        networkVariable.Table = table
        ' The table's parent is overwritten by each instance read, so it ends up pointing to the
        ' parent of the last instance of that table.
        table.Parent = parent
        ' CPs are read after the instance is fully set up, because inherited CPs take their type
        ' from this parent NV.
        ReadConfigurationProperties(item, networkVariable.ConfigurationProperties, networkVariable)
        list.Add(networkVariable)
    End Sub

#End Region

#Region "Check Nv Cp Implementation"

    ''' <summary>
    ''' Reports structural gaps through ErrorManager without throwing: instances without a table,
    ''' nci variables without a CP, and table entries that no instance uses. Runs last in
    ''' ReadSourceXml, after every instance has been linked.
    ''' </summary>
    Private Sub CheckNvCpImplementation()
        For Each lmo In XifManager.LonMarkObjects
            CheckNvImplementation(lmo.NetworkVariables, lmo.ProgrammaticName)
            CheckCPImplementation(lmo.ConfigurationProperties, $"the LMO '{lmo.ProgrammaticName}'")
        Next

        CheckNciConfigurationProperties()

        For Each nv In XifManager.NvTable.Values
            If nv.Items.Count = 0 Then
                ErrorManager.LogError(New Exception($"nv header '{nv.CFileName}' doeasn't have a child"), "")
            End If
        Next

        For Each item In XifManager.CpTable.Values
            If item.Items.Count = 0 Then
                ErrorManager.LogError(New Exception($"cp header '{item.CFileName}' doeasn't have a child"), "")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reports each NV instance that has no table, then checks that NV's own CPs.
    ''' </summary>
    Private Sub CheckNvImplementation(items As List(Of NetworkVariable), parentName As String)
        For Each item In items
            If item.Table Is Nothing Then
                ErrorManager.LogError(New Exception($"nv '{item.ProgrammaticName}' in '{parentName}' doeasn't have a header"), "")
            End If
            CheckCPImplementation(item.ConfigurationProperties, $"the '{item.ProgrammaticName}' of LMO '{parentName}'")
        Next
    End Sub

    Private Sub CheckCPImplementation(items As List(Of ConfigurationProperty), parentName As String)
        For Each item In items
            If item.Table Is Nothing Then
                ErrorManager.LogError(New Exception($"cp '{item.Name}' in '{parentName}' doeasn't have a header"), "")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the CP check before the NV check, so CP lookups use member numbers as read from the
    ''' XML. CheckNvIncludedInDrf must come last, because it relies on the FptChecked counts that
    ''' the NV check sets on the tables.
    ''' </summary>
    Private Sub CheckFunctionProfileTemplate()
        Dim files As List(Of ProfileFile)

        ' Only profile files for the device's program ID are used here.
        files = DrfManager.GetAllFiles(Of ProfileFile)(XifManager.XifFile.ProgramId)
        CheckCpFunctionProfileTemplate(files)
        CheckNvFunctionProfileTemplate(files)

        For Each lon As LonMarkObject In XifManager.LonMarkObjects
            CheckNvIncludedInDrf(lon.NetworkVariables, $"in the lonmark Object {lon.Name} ({lon.TypeIndex})")
        Next

    End Sub

    Private Sub CheckNciConfigurationProperties()
        For Each nv In XifManager.NetworkVariables
            If nv.ConfigurationProperty Is Nothing Then
                ErrorManager.LogError(New Exception($"The nci network variable '{nv.ProgrammaticName}' doesn't have a configuration property in any lonMarkObject"), "")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Instances without a table are skipped here, since CheckNvImplementation reports them. A
    ''' table never matched by a profile NV (FptChecked still 0) is a hard error. Otherwise the
    ''' profile-derived settings stored on the table are copied onto the instance.
    ''' </summary>
    Private Sub CheckNvIncludedInDrf(list As List(Of NetworkVariable), parentInfo As String)
        For Each nv In list
            If nv.Table Is Nothing Then
                Continue For
            End If
            If nv.Table.FptChecked = 0 Then
                Throw New Exception($"The network variable '{nv.Name}' with lmo member number '{nv.LonMarkMemberNumber}' {parentInfo} was not found in Drf!")
            End If

            nv.Polled = nv.Table.Polled
            nv.ServiceType = nv.Table.ServiceType
            nv.ManufacturerAssigned = nv.Table.ManufacturerAssigned
            nv.LonMarkMemberNumber = nv.Table.LonMarkMemberNumber
        Next

    End Sub

    ''' <summary>
    ''' For every profile LonMark object, checks each device object of the same type index. Profile
    ''' CPs with member number 0 belong to the object itself; others belong to the NV with that
    ''' member number or profile name. A missing mandatory NV throws; a missing mandatory CP only
    ''' logs a warning. Each CP found that has a table gets its table's FptChecked count raised.
    ''' </summary>
    Private Sub CheckCpFunctionProfileTemplate(list As List(Of ProfileFile))
        For Each file In list
            For Each profileLmo As ProfileLonMarkObject In file.LonMarkObjects.Values
                Dim lmoList As List(Of LonMarkObject)
                lmoList = GetLonMarkObjectByTypeIndex(profileLmo.TypeIndex)
                For Each lmo In lmoList
                    lmo.FptChecked += 1
                    For Each fptCp As ProfileConfigurationProperty In profileLmo.ConfigurationProperties
                        Dim obj As ConfigurationProperty
                        Select Case fptCp.LonMarkMemberNumber
                            Case 0
                                obj = GetConfigurationPropertyByType(fptCp.TypeIndex, fptCp.TypeScope, lmo.ConfigurationProperties)
                                If obj Is Nothing AndAlso fptCp.Mandatory Then
                                    ErrorManager.LogMessage(String.Format("The configuration property '{0}' was not found in LonMarkObject {1}({2})!", fptCp.Name, profileLmo.Name, profileLmo.TypeIndex), "Warning", MessageSeverity.Warning)
                                End If
                            Case Else
                                Dim nv As NetworkVariable = GetNetworkVariableByLonMemberNumber(fptCp.LonMarkMemberNumber, fptCp.Name, lmo.NetworkVariables)
                                If nv Is Nothing Then
                                    If fptCp.Mandatory Then
                                        Throw New Exception(String.Format("The network variable with lmo member number '{0}' in LonMarkObject {1}({2}) was not found!", fptCp.LonMarkMemberNumber, profileLmo.Name, profileLmo.TypeIndex))
                                    Else
                                        ' Continue For applies to the innermost loop, so an
                                        ' optional NV that is missing only skips this profile CP.
                                        Continue For
                                    End If
                                End If
                                obj = GetConfigurationPropertyByType(fptCp.TypeIndex, fptCp.TypeScope, nv.ConfigurationProperties)
                                If obj Is Nothing AndAlso fptCp.Mandatory Then
                                    ErrorManager.LogMessage(String.Format("The configuration property '{0}' was not found in the network variable {4} ({3}) in the LonMarkObject {1}({2})!", fptCp.Name, profileLmo.Name, profileLmo.TypeIndex, nv.LonMarkMemberNumber, nv.Table.FptName), "Warning", MessageSeverity.Warning)
                                End If
                        End Select
                        If obj Is Nothing OrElse obj.Table Is Nothing Then
                            Continue For
                        End If
                        obj.Table.FptChecked += 1
                    Next
                Next
            Next
        Next

    End Sub

    ''' <summary>
    ''' Matches on the table's type index and type scope. Instances without a table are ignored.
    ''' Returns the first match, or Nothing.
    ''' </summary>
    Private Function GetConfigurationPropertyByType(typeIndex As Integer, typeScope As FileScope, list As List(Of ConfigurationProperty)) As ConfigurationProperty
        For Each obj In list
            If obj.Table Is Nothing Then
                Continue For
            End If
            If obj.Table.TypeIndex = typeIndex AndAlso obj.Table.TypeScope = typeScope Then
                Return obj
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a new list each time, which is empty when no device object has the type index.
    ''' </summary>
    Private Function GetLonMarkObjectByTypeIndex(typeIndex As Integer) As List(Of LonMarkObject)
        Dim result As List(Of LonMarkObject)
        result = New List(Of LonMarkObject)
        For Each item In XifManager.LonMarkObjects
            If item.TypeIndex = typeIndex Then
                result.Add(item)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Each NV is tested on its table's profile name before its member number, and the first NV
    ''' matching either test is returned. For example, searching member 1 with name "y" over [A:
    ''' name "x", member 2; B: member 1] returns B. A name match on a later NV loses to a
    ''' member-number match on an earlier one.
    ''' </summary>
    Private Function GetNetworkVariableByLonMemberNumber(memberNumber As Integer, name As String, list As List(Of NetworkVariable)) As NetworkVariable
        For Each obj In list
            If obj.Table IsNot Nothing AndAlso Not String.IsNullOrEmpty(obj.Table.FptName) AndAlso obj.Table.FptName.Equals(name) Then
                Return obj
            End If
            If obj.LonMarkMemberNumber = memberNumber Then
                Return obj
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies profile data (service type, polled flag, manufacturer-assigned flag, member number)
    ''' onto each matched NV's table. A table already counted in FptChecked is skipped, so a table
    ''' shared by several instances takes its data from the first profile NV that matched.
    ''' </summary>
    Private Sub CheckNvFunctionProfileTemplate(list As List(Of ProfileFile))
        For Each file In list
            For Each profileLmo As ProfileLonMarkObject In file.LonMarkObjects.Values
                Dim lmoList As List(Of LonMarkObject)
                lmoList = GetLonMarkObjectByTypeIndex(profileLmo.TypeIndex)
                For Each lmo In lmoList
                    ' Together with the CP check, each device object is counted once per pass for
                    ' every matching profile object.
                    lmo.FptChecked += 1
                    For Each profileNv As ProfileNetworkVariable In profileLmo.NetworkVariables
                        Dim nv As NetworkVariable
                        nv = GetNetworkVariableByLonMemberNumber(profileNv.MemberNumber, profileNv.Name, lmo.NetworkVariables)
                        If nv Is Nothing Then
                            If profileNv.Mandatory Then
                                Throw New Exception($"The network variable '{profileNv.Name}' with lmo member number '{profileNv.MemberNumber}' in LonMarkObject {profileLmo.Name}({profileLmo.TypeIndex}) was not found!")
                            Else
                                Continue For
                            End If
                        ElseIf nv.Table.FptChecked > 0 Then
                            Continue For
                        End If
                        ' A service type that came from the XML is kept; only missing ones take
                        ' the profile's decoded value.
                        If Not nv.Table.ServiceTypeLoaded Then
                            nv.Table.ServiceType = profileNv.GetDecodedServiceType()
                        End If

                        nv.Table.Polled = profileNv.Polled
                        ' Any profile source scope with a numeric value above zero marks the NV as
                        ' manufacturer-assigned.
                        nv.Table.ManufacturerAssigned = CInt(profileNv.Source.Scope) > 0
                        nv.Table.FptChecked += 1
                        nv.Table.LonMarkMemberNumber = profileNv.MemberNumber

                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns True for NVs whose parent is not a LonMark object, and False when the parent
    ''' object's profile has no NV with the given name.
    ''' </summary>
    Private Function IsNvFptValid(nv As NetworkVariable, fptName As String) As Boolean
        Dim lmo As LonMarkObject
        Dim profileNv As ProfileNetworkVariable
        lmo = TryCast(nv.Parent, LonMarkObject)
        If lmo Is Nothing Then
            Return True
        End If
        profileNv = GetFptNetworkVariable(fptName, lmo.TypeIndex)
        If profileNv Is Nothing Then
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True for CPs whose parent is not a LonMark object, and False when no profile CP with
    ''' that name exists for the parent's type index.
    ''' </summary>
    Private Function IsCpFptValid(cp As ConfigurationProperty, fptName As String) As Boolean
        Dim lmo As LonMarkObject
        Dim profileCp As ProfileConfigurationProperty
        lmo = TryCast(cp.Parent, LonMarkObject)
        If lmo Is Nothing Then
            Return True
        End If
        profileCp = GetFptConfigurationProperty(fptName, lmo.TypeIndex)
        If profileCp Is Nothing Then
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks up the LonMark object by type index in each profile file for the device's program ID.
    ''' Any failure in a file, such as a missing object, is ignored and the next file is tried.
    ''' Names are compared exactly.
    ''' </summary>
    Private Function GetFptConfigurationProperty(name As String, lmoTypeIndex As Integer) As ProfileConfigurationProperty
        Dim files As List(Of ProfileFile)
        files = DrfManager.GetAllFiles(Of ProfileFile)(XifManager.XifFile.ProgramId)
        For Each file In files
            Try
                Dim lmo As ProfileLonMarkObject
                lmo = file.LonMarkObjects(lmoTypeIndex)
                For Each item As ProfileConfigurationProperty In lmo.ConfigurationProperties
                    If item.Name = name Then
                        Return item
                    End If
                Next
            Catch ex As Exception
                'Ignore
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Works like GetFptConfigurationProperty but over the profile object's network variables.
    ''' </summary>
    Private Function GetFptNetworkVariable(name As String, lmoTypeIndex As Integer) As ProfileNetworkVariable
        Dim files As List(Of ProfileFile)
        files = DrfManager.GetAllFiles(Of ProfileFile)(XifManager.XifFile.ProgramId)
        For Each file In files
            Try
                Dim lmo As ProfileLonMarkObject
                lmo = file.LonMarkObjects(lmoTypeIndex)
                For Each item As ProfileNetworkVariable In lmo.NetworkVariables
                    If item.Name = name Then
                        Return item
                    End If
                Next
            Catch ex As Exception
                'Ignore
            End Try
        Next
        Return Nothing
    End Function

#End Region

#Region "Configuration Properties"

    ''' <summary>
    ''' Writes several lists into a single CPS group, including items without a table, which are
    ''' then written without a cFileName. A call with two lists, as for the device CPs, resolves to
    ''' this overload; a single list resolves to the overload below.
    ''' </summary>
    Public Sub WriteConfigurationProperties(writer As XmlTextWriter, ParamArray lists As IEnumerable(Of ConfigurationProperty)())
        writer.WriteStartElement(CPGroup)
        For Each list As IEnumerable(Of ConfigurationProperty) In lists
            For Each item As ConfigurationProperty In list
                WriteConfigurationProperty(writer, item)
            Next
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Skips items without a table. Those could not be read back, since GetConfigurationProperty
    ''' needs a cFileName that names a table entry.
    ''' </summary>
    Public Sub WriteConfigurationProperties(writer As XmlTextWriter, list As IEnumerable(Of ConfigurationProperty))
        writer.WriteStartElement(CPGroup)
        For Each item As ConfigurationProperty In list
            If item.Table Is Nothing Then
                Continue For
            End If
            WriteConfigurationProperty(writer, item)
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Multi-element CPs write an ELEMENTS block; scalar CPs write a single value attribute.
    ''' </summary>
    Public Sub WriteConfigurationProperty(writer As XmlTextWriter, item As ConfigurationProperty)
        'Write configuration properties
        writer.WriteStartElement(CPItem)
        If item.Table IsNot Nothing Then
            Tools.WriteXmlAttribute(writer, "cFileName", item.Table.CFileName)
        End If
        Tools.WriteXmlAttribute(writer, "name", item.Name)
        If item.Dimension > 1 Then
            WriteConfigurationPropertyElements(writer, item)
        Else
            WriteRawValues(writer, item)
        End If
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' For each ConfigurationPropertyFlag member, reads the public instance property of the same
    ''' name through reflection. It writes "true" or "false" under an attribute named exactly like
    ''' the member. The property value must convert to Boolean.
    ''' </summary>
    Private Sub WriteCpFlag(writer As XmlTextWriter, item As ConfigurationProperty)
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.GetProperty
        Dim result As Boolean
        For Each value As ConfigurationPropertyFlag In [Enum].GetValues(GetType(ConfigurationPropertyFlag))
            result = item.GetType().InvokeMember(value.ToString, flags, Nothing, item, Nothing)
            Tools.WriteXmlAttribute(writer, value.ToString(), result.ToString.ToLower)
        Next
    End Sub


    ''' <summary>
    ''' Only a literal "true" sets a flag, and only to True; absent or other values leave the
    ''' property as it was. The attribute name is looked up in lower case.
    ''' </summary>
    Private Sub ReadCpFlag(item As XmlElement, cp As ConfigurationProperty)
        For Each value As ConfigurationPropertyFlag In [Enum].GetValues(GetType(ConfigurationPropertyFlag))
            If Tools.ReadXmlAttribute(item, (value.ToString).ToLower, "false") = "true" Then
                SetValueIfNoNull(Of Boolean)(cp, value.ToString(), True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes elements with 0-based sequential index attributes in list order, which
    ''' ReadConfigurationPropertyElements uses to place each value.
    ''' </summary>
    Private Sub WriteConfigurationPropertyElements(writer As XmlTextWriter, item As ConfigurationProperty)
        Dim index As Integer
        index = 0
        writer.WriteStartElement("ELEMENTS")
        For Each element As ConfigurationProperty In item.Elements
            writer.WriteStartElement("ELEMENT")
            Tools.WriteXmlAttribute(writer, "index", index)
            WriteRawValues(writer, element)
            writer.WriteEndElement()
            index += 1
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Only the value text is written, empty when Value is Nothing. Readers therefore fall through
    ''' from the missing rawValue to value.
    ''' </summary>
    Private Sub WriteRawValues(writer As XmlTextWriter, item As ConfigurationProperty)
        If item.Value IsNot Nothing Then
            Tools.WriteXmlAttribute(writer, "value", item.Value.ToString())
        Else
            Tools.WriteXmlAttribute(writer, "value", "")
        End If
    End Sub

    ''' <summary>
    ''' Reads CPS/CP directly under root. Each failure is rethrown with the node's XML and stops the
    ''' read.
    ''' </summary>
    Public Sub ReadConfigurationProperties(root As XmlElement, list As List(Of ConfigurationProperty), parent As Object)
        Dim nodes As XmlNodeList
        nodes = root.SelectNodes($"{CPGroup}/{CPItem}")
        For Each node As XmlElement In nodes
            Try
                ReadConfigurationProperty(node, list, parent)
            Catch ex As Exception
                Throw New Exception(String.Format("An error occurred while reading the cp for the node '{0}'. The error was:", node.OuterXml), ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Creates the CP instance and ties both the instance and its table to the parent. For an
    ''' inherited CP, the parent must be a NetworkVariable whose type size equals the CP's Length. A
    ''' fixed-type NV provides a clone of its format; a changeable one provides its table's
    ''' default-value type. For example, a 2-byte default type with a CP Length of 4 throws.
    ''' </summary>
    Public Sub ReadConfigurationProperty(item As XmlElement, list As List(Of ConfigurationProperty), parent As Object)
        Dim configurationProperty As ConfigurationProperty
        Dim typeInfo As TypeFormatInfo = Nothing
        Dim nvName As String = String.Empty
        configurationProperty = GetConfigurationProperty(item)
        configurationProperty.Parent = parent
        configurationProperty.Table.SetParent(parent)
        If configurationProperty.Inherited Then
            Dim nv As NetworkVariable
            nv = CType(parent, NetworkVariable)
            nvName = nv.Name
            If Not nv.ChangeableType Then
                If nv.Format IsNot Nothing Then
                    typeInfo = nv.Format.Clone()
                End If
            Else
                If nv.Table IsNot Nothing Then
                    typeInfo = nv.Table.DefaultValueFormat
                    ' For changeable NVs, error messages name the table's C file name rather than
                    ' the instance name.
                    nvName = nv.Table.CFileName
                Else
                    If TypeOf nv Is TableNetworkVariable Then
                        typeInfo = CType(nv, TableNetworkVariable).DefaultValueFormat
                        nvName = CType(nv, TableNetworkVariable).CFileName
                    End If
                End If
            End If
            If typeInfo Is Nothing Then
                Throw New Exception(String.Format("The nv {0}'s 'defaultValueTypeName' was not found or invalid in Xml!", nvName))
            End If
            If typeInfo.TypeRootNode.NodeInfo.Size <> configurationProperty.Length Then
                Throw New Exception(String.Format("The nv {0}'s 'defaultValueTypeName' {3} mismatches with the inherited cp ({1})'s length {2}!", nvName, configurationProperty.Table.CFileName, configurationProperty.Length, typeInfo.TypeName))
            End If
        End If
        ' The Contains check keeps a CP from being listed twice for the same parent.
        If Not list.Contains(configurationProperty) Then list.Add(configurationProperty)
    End Sub

    ''' <summary>
    ''' Writes each ELEMENT value into the pre-built element at its index. A missing index attribute
    ''' targets element 0, and an index at or beyond the element count fails the indexer.
    ''' </summary>
    Private Sub ReadConfigurationPropertyElements(item As XmlElement, cp As ConfigurationProperty)
        Dim element As ConfigurationProperty
        Dim index As Integer
        For Each elementItem As XmlElement In item.SelectNodes("ELEMENTS/ELEMENT")
            index = Tools.ReadXmlAttribute(elementItem, "index", 0)
            element = cp.Elements(index)
            If Not SetValueIfNoNull(Of String)(element, "RawValue", Tools.ReadXmlAttribute(elementItem, "rawValue", "")) Then
                SetValueIfNoNull(Of String)(element, "Value", Tools.ReadXmlAttribute(elementItem, "value", ""))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads an nci CP as a table CP with key 0, so its sort value starts as "0000". It attaches
    ''' the CP to the NV and parents it to the LonMark object whose TypeIndex equals lmoTypeIndex
    ''' (default 0).
    ''' </summary>
    Public Sub ReadNciConfigurationProperty(item As XmlElement, nv As NetworkVariable)
        Dim configurationProperty As ConfigurationProperty
        Dim lmo As LonMarkObject
        configurationProperty = ReadCpTable(item, 0)
        lmo = Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(XifManager, $"LonMarkObjects:TypeIndex = {CInt(Tools.ReadXmlAttribute(item, "lmoTypeIndex", 0))}")
        nv.ConfigurationProperty = configurationProperty
        configurationProperty.Parent = lmo
    End Sub

    ''' <summary>
    ''' Finds the table entry by cFileName, first in CpTable, then among CP-backed NVs in NvTable; a
    ''' name in neither throws. For an NV-backed CP, the new instance is also assigned to the NV
    ''' table's first instance, so that NV must already have been read. The instance is then
    ''' registered with its table and given its name and value.
    ''' </summary>
    Public Function GetConfigurationProperty(item As XmlElement) As ConfigurationProperty
        Dim configurationProperty As ConfigurationProperty
        Dim fileName As String
        Dim nv As TableNetworkVariable = Nothing
        Dim tcp As TableConfigurationProperty
        fileName = Tools.ReadXmlAttribute(item, "cFileName", "")
        tcp = Nothing
        If XifManager.CpTable.ContainsKey(fileName) Then
            tcp = XifManager.CpTable.Item(fileName)
            configurationProperty = tcp.GetInstance()
        Else
            If Not XifManager.NvTable.ContainsKey(fileName) Then
                Throw New Exception(String.Format("The cp '{0}' is not included in the cp table.", fileName))
            End If
            nv = XifManager.NvTable.Item(fileName)
            tcp = CType(nv.ConfigurationProperty, TableConfigurationProperty)
            configurationProperty = tcp.GetInstance()
            nv.Items.Item(0).ConfigurationProperty = configurationProperty
        End If

        tcp.Items.Add(configurationProperty)
        configurationProperty.Table = tcp
        SetValueIfNoNull(Of String)(configurationProperty, "Name", Tools.ReadXmlAttribute(item, "name", ""))
        ' Whether elements were created decides between element-wise values and a single raw value
        ' or value.
        If configurationProperty.Elements.Count > 0 Then
            ReadConfigurationPropertyElements(item, configurationProperty)
        Else
            If Not SetValueIfNoNull(Of String)(configurationProperty, "RawValue", Tools.ReadXmlAttribute(item, "rawValue", "")) Then
                SetValueIfNoNull(Of String)(configurationProperty, "Value", Tools.ReadXmlAttribute(item, "value", ""))
            End If
        End If
        Return configurationProperty
    End Function

#End Region

#Region "Lon Mark Objects"

    ''' <summary>
    ''' Writes each object's type index and name, then its NVs, then its CPs. ReadLonMarkObjects
    ''' reads them back in that order.
    ''' </summary>
    Public Sub WriteLonMarkObjects(writer As XmlTextWriter, items As IEnumerable(Of LonMarkObject))
        writer.WriteStartElement(LMOGroup)
        For Each item As LonMarkObject In items
            writer.WriteStartElement(LMOItem)
            Tools.WriteXmlAttribute(writer, "typeIndex", item.TypeIndex)
            Tools.WriteXmlAttribute(writer, "name", item.Name)
            If item.NetworkVariables.Count > 0 Then
                WriteNetworkVariables(writer, item.NetworkVariables)
            End If
            If item.ConfigurationProperties.Count > 0 Then
                WriteConfigurationProperties(writer, item.ConfigurationProperties)
            End If
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Within each object, NVs are read before CPs, so CPs backed by those NVs can find their
    ''' instances. The programmatic name is copied from the name only after the name has been
    ''' applied.
    ''' </summary>
    Public Sub ReadLonMarkObjects(root As XmlElement, list As List(Of LonMarkObject))
        Dim nodes As XmlNodeList
        nodes = root.SelectNodes($"{LMOGroup}/{LMOItem}")
        For Each node As XmlElement In nodes
            Dim lmo As LonMarkObject
            Try
                ' Index and type index both default to 0 when missing.
                lmo = New LonMarkObject(XifManager.XifFile, Tools.ReadXmlAttribute(node, "index", 0), Tools.ReadXmlAttribute(node, "typeIndex", 0))
                SetValueIfNoNull(Of String)(lmo, "Name", Tools.ReadXmlAttribute(node, "name", ""))
                SetValueIfNoNull(Of String)(lmo, "SortKey", Tools.ReadXmlAttribute(node, "sortKey", ""))
                lmo.ProgrammaticName = lmo.Name
                ReadNetworkVariables(node, lmo.NetworkVariables, lmo)
                ReadConfigurationProperties(node, lmo.ConfigurationProperties, lmo)
                list.Add(lmo)
            Catch ex As Exception
                Throw New Exception(String.Format("An error occurred while reading the lmo for the node '{0}'. The error was:", node.OuterXml), ex)
            End Try
        Next
    End Sub

#End Region


#Region "Write Xml"

    ''' <summary>
    ''' Prepares the NV and CP tables before writing. An empty CP table is built from the builder,
    ''' otherwise the NV name table is reset. Then each section is written in turn under the
    ''' DeviceSource root. Sections with no items are skipped, except the tables and include files,
    ''' which are always written.
    ''' </summary>
    Public Sub WriteFirmwareXml(filename As String)

        If XifManager.CpTable.Count = 0 Then
            XifManager.ShortStackDevBuilder.CreateNvCpTable()
        Else
            XifManager.ShortStackDevBuilder.ResetNvNameTable()
        End If

        ' UTF-8 with indentation; the Using block disposes the writer even if a section throws
        ' partway through.
        Using writer As New XmlTextWriter(filename, System.Text.Encoding.UTF8)
            writer.Formatting = Formatting.Indented
            writer.WriteStartDocument()
            writer.WriteStartElement(XmlSourceName)
            WriteTemplateAttributs(writer)
            WriteLines(writer, XifManager.XifFile.HeaderLines, GetType(XifHeadLine))
            WriteIncludesFiles(writer, XifManager.ShortStackDevBuilder)
            WriteCpsTable(writer, XifManager.CpTable.Values)
            WriteNvTable(writer, XifManager.NvTable.Values)
            ' The manager's own LonMark object list is preferred; the file's list is only written
            ' when the manager has none.
            If XifManager.LonMarkObjects.Count > 0 Then
                WriteLonMarkObjects(writer, XifManager.LonMarkObjects)
            ElseIf XifManager.XifFile.LonMarkObjects.Count > 0 Then
                WriteLonMarkObjects(writer, XifManager.XifFile.LonMarkObjects)
            End If
            If XifManager.XifBuilder(NetworkVariableType.Nci).Count > 0 Then
                WriteNetworkVariables(writer, XifManager.XifBuilder(NetworkVariableType.Nci))
            End If
            ' Device CPs and read-only device CPs share one CPS group. On reading they all land in
            ' the manager's ConfigurationProperties list.
            If XifManager.XifBuilder.ConfigurationProperties(ConfigurationPropertyType.Device).Count > 0 OrElse XifManager.XifBuilder.ConfigurationProperties(ConfigurationPropertyType.DeviceReadOnly).Count > 0 Then
                WriteConfigurationProperties(writer, XifManager.XifBuilder.ConfigurationProperties(ConfigurationPropertyType.Device), XifManager.XifBuilder.ConfigurationProperties(ConfigurationPropertyType.DeviceReadOnly))
            End If
            If XifManager.XifFile.MessageTags.Count > 0 Then
                WriteMessageTags(writer)
            End If
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Close()
        End Using
    End Sub

#End Region

#Region "Read Xml"

    ''' <summary>
    ''' Loads the file and rebuilds the manager from it. Returns True only when every step,
    ''' including the profile checks, completes. Any exception is logged, printed to the console and
    ''' reported as False, and the manager may then hold partly read data.
    ''' </summary>
    Public Function ReadSourceXml(fileName As String) As Boolean
        Dim document As XmlDocument
        Dim root As XmlNode
        document = New XmlDocument()
        Try
            ' Sets a shared loading mode on ConfigurationProperty before any CP is created. It is
            ' left set after this method returns.
            ConfigurationProperty.LoadingMode = "Firmware"
            document.Load(fileName)
            root = document.SelectSingleNode(XmlSourceName)
            ' Clearing happens after the document parses, so a file that is not valid XML leaves
            ' the current model untouched.
            XifManager.Clear()
            ' Header lines come first because they set the program ID, which type and profile
            ' lookups in later steps depend on.
            ReadXifFileLines(root)
            ReadCHFiles(root.SelectSingleNode("CHFile"))
            ReadNvsTable(root)
            ReadCpsTable(root)
            ' Root-level NVs (the nci variables) are read before LonMark objects and device CPs.
            ' This means an NV-backed CP in any later section finds its NV's first instance.
            ReadNetworkVariables(root, XifManager.NetworkVariables, XifManager)
            ReadLonMarkObjects(root, XifManager.LonMarkObjects)
            ReadConfigurationProperties(root, XifManager.ConfigurationProperties, XifManager)
            ReadMessageTags(root, XifManager.MessageTags)
            ' Indexing runs after all instances exist, and CP tables are completed before the
            ' profile checks run.
            InitializeObjectIndex()
            InitializeConfigurationProperties()
            XifManager.XifBuilder.InitializeConfigurationPropertiesFirmwareVersion()
            CheckFunctionProfileTemplate()
            CheckNvCpImplementation()
            Return True

        Catch ex As Exception
            ErrorManager.LogError(New Exception(String.Format("An error occurred while reading xml file '{0}' The error was:", fileName), ex))
            Console.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Numbers every NV instance across all tables in table order; for example, table A with two
    ''' instances and table B with one gives 0, 1 and 2. It then numbers LonMark objects and each
    ''' object's NVs, and re-indexes every CP attached to them. Root NVs get their own sort values.
    ''' </summary>
    Private Sub InitializeObjectIndex()
#Region "Nv Index"

        Dim index As Integer

        index = 0
        For Each nv In XifManager.NvTable.Values
            For Each instance In nv.Items
                instance.Index = index
                index += 1
            Next
        Next

#End Region


#Region "LonMarkObjects"

        index = 0
        For Each lonMarkObject In XifManager.LonMarkObjects
            lonMarkObject.Index = index
            Dim memberIndex As Integer
            memberIndex = 0
            For Each nv In lonMarkObject.NetworkVariables
                nv.LonMarkMemberIndex = memberIndex
                nv.LonMarkObjectNumber = index
                memberIndex += 1
                ' CPs on an NV and CPs on the object itself both recompute their indexes after the
                ' owning NV or object has been numbered.
                For Each cp In nv.ConfigurationProperties
                    cp.InitializeObjectIndex()
                Next
            Next
            For Each cp In lonMarkObject.ConfigurationProperties
                cp.InitializeObjectIndex()
            Next
            index += 1
        Next

#End Region


#Region "Network Variables"
        index = 0
        For Each nv In XifManager.NetworkVariables
            ' Root-level NVs belong to no LonMark object, so their member index, object number and
            ' member number are all set to -1.
            nv.LonMarkMemberIndex = -1
            nv.LonMarkObjectNumber = -1
            nv.LonMarkMemberNumber = -1
            If nv.ConfigurationProperty IsNot Nothing Then
                ' The nci CP's sort value follows the NV's position with eight digits; the fourth
                ' NV gives "00000003".
                nv.ConfigurationProperty.SortValue = index.ToString("00000000")
            End If
            index += 1
        Next
#End Region
    End Sub

    ''' <summary>
    ''' Copies each used table's instances into its ConfigurationProperties list and propagates the
    ''' table's Inherited flag to them. It sets Multiple to the opposite of Shared. Tables with no
    ''' instances are left untouched.
    ''' </summary>
    Private Sub InitializeConfigurationProperties()
        For Each item As TableConfigurationProperty In XifManager.CpTable.Values
            If item.Items.Count > 0 Then
                For Each configurationProperty As ConfigurationProperty In item.Items
                    item.ConfigurationProperties.Add(configurationProperty)
                    configurationProperty.Inherited = item.Inherited
                Next
                item.Multiple = Not item.Shared
            End If
        Next

    End Sub

    ''' <summary>
    ''' The date is UTC in "yyyy-MM-dd HH:mm:ss" form. The guidelines version is written as text
    ''' that ReadXifFileLines parses back with New Version.
    ''' </summary>
    Private Sub WriteTemplateAttributs(writer As XmlTextWriter)
        Tools.WriteXmlAttribute(writer, "usage", Usage)
        Tools.WriteXmlAttribute(writer, "date", Date.UtcNow.ToString("yyyy-MM-dd HH:mm:ss"))
        Tools.WriteXmlAttribute(writer, "selfDoc", XifManager.XifFile.SelfDocumentation)
        Tools.WriteXmlAttribute(writer, "guidelines", XifManager.XifFile.GuidelinesVersion.ToString())
    End Sub

    ''' <summary>
    ''' Disables four header lines and two fields of the file-description line on the file's own
    ''' header, then writes the header under INTERFACES/INTERFACE. The disabled state remains on
    ''' XifFile afterwards.
    ''' </summary>
    Private Sub WriteLines(writer As XmlTextWriter, value As Lines, valueType As Type)
        XifManager.XifFile.HeaderLines.SetLinesAvailabilities(New Integer() {XifHeadLine.CopyrightInfo, XifHeadLine.ProgramID, XifHeadLine.OptionalCopyrightInfo, XifHeadLine.FileDescription}, False)
        XifManager.XifFile.HeaderLines(XifHeadLine.FileDescription).SetFieldsAvailabilities(New Integer() {FileDescription.Name, FileDescription.File}, False)
        XifManager.XifFile.HeaderLines.WriteXml(writer, DeviceInterfaceGroup, DeviceInterfaceItem)
    End Sub

    ''' <summary>
    ''' The guidelines attribute must parse as a Version, or the whole read fails. The program ID is
    ''' built from the program ID line with its colons removed, so "AA:BB" becomes "AABB".
    ''' </summary>
    Private Sub ReadXifFileLines(root As XmlElement)
        XifManager.XifFile.SelfDocumentation = Tools.ReadXmlAttribute(root, "selfDoc", "")
        XifManager.XifFile.GuidelinesVersion = New Version(XmlTools.GetAttributeValue("guidelines", root))
        XifManager.XifFile.HeaderLines.ReadXml(root, DeviceInterfaceGroup, DeviceInterfaceItem)
        XifManager.XifFile.ProgramId = New ProgramIdInfo(XifManager.XifFile.HeaderLines.Item(XifHeadLine.ProgramID).GetLine.Replace(":", ""))
    End Sub

    ''' <summary>
    ''' Writes one Parameter per HFile member. index holds the member's numeric value, an attribute
    ''' named after the member holds the line's numeric value, and displayName comes from the
    ''' member's DisplayNameAttribute.
    ''' </summary>
    Private Sub WriteHFileLine(writer As XmlTextWriter)
        Dim attribute As DisplayNameAttribute

        writer.WriteStartElement("Parameters")
        For Each item As HFile In [Enum].GetValues(GetType(HFile))
            attribute = Tools.GetEnumMemberAttribute(Of DisplayNameAttribute)(item)
            writer.WriteStartElement("Parameter")
            Tools.WriteXmlAttribute(writer, "index", item)
            Tools.WriteXmlAttribute(writer, item.ToString(), XifManager.ShortStackDevBuilder.HFileLine(item).GetNumericValue())
            Tools.WriteXmlAttribute(writer, "displayName", attribute.DisplayName)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The index selects the HFile member, and the value is then read from the attribute named
    ''' after that member. A missing index targets member 0.
    ''' </summary>
    Private Sub ReadHFileLine(root As XmlElement)
        Dim item As HFile
        For Each lineElement As XmlElement In root.SelectNodes("Parameters/Parameter")
            item = Tools.ReadXmlAttribute(lineElement, "index", 0)
            XifManager.ShortStackDevBuilder.HFileLine(item).SetValue(Tools.ReadXmlAttribute(lineElement, item.ToString, ""))
        Next
    End Sub

#End Region


#Region "Message Tag"
    ''' <summary>
    ''' Writes bindable and direction in lower case; ReadMessageTag compares bindable against the
    ''' lower-case "true".
    ''' </summary>
    Private Sub WriteMessageTags(writer As XmlTextWriter)
        writer.WriteStartElement(TAGGroup)
        For Each item As MessageTag In XifManager.XifFile.MessageTags
            writer.WriteStartElement(TAGItem)
            Tools.WriteXmlAttribute(writer, "index", item.Index)
            Tools.WriteXmlAttribute(writer, "bindable", item.Bindable.ToString.ToLower)
            Tools.WriteXmlAttribute(writer, "name", item.Name)
            Tools.WriteXmlAttribute(writer, "direction", item.Direction.ToString.ToLower)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Appends tags without clearing the list. Each failure is rethrown with the node's XML and
    ''' stops the read.
    ''' </summary>
    Private Sub ReadMessageTags(root As XmlElement, list As List(Of MessageTag))
        Dim nodes As XmlNodeList
        nodes = root.SelectNodes($"{TAGGroup}/{TAGItem}")
        For Each node As XmlElement In nodes
            Try
                list.Add(ReadMessageTag(node))
            Catch ex As Exception
                Throw New Exception(String.Format("An error occurred while reading the mt for the node '{0}'. The error was:", node.OuterXml), ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' bindable is true only for an exact "true", the index defaults to 0, and a missing sortKey
    ''' becomes "9999".
    ''' </summary>
    Private Function ReadMessageTag(item As XmlElement) As MessageTag
        Dim tag As MessageTag
        tag = New MessageTag(XmlTools.GetAttributeValue("name", item), XmlTools.GetAttributeValue("bindable", item, "false") = "true", XmlTools.GetAttributeValue("direction", item), XmlTools.GetAttributeValue("index", item, 0))
        tag.SortKey = XmlTools.GetAttributeValue("sortKey", item, "9999")
        Return tag
    End Function

#End Region

    ''' <summary>
    ''' Returns format info for the first type in the scope's tree whose size equals length, so when
    ''' several types share a size, the tree's enumeration order decides. Returns Nothing when no
    ''' type has that size.
    ''' </summary>
    Public Function GetDefaultValueTypeByLength(length As Integer, programId As ProgramIdInfo, scope As FileScope, source As TypeTreeSource) As TypeFormatInfo

        Dim typeFile As TypeFile
        typeFile = DrfManager.GetFileFromProgramId(Of TypeFile)(scope, programId, True)
        For Each item In typeFile(source).Values
            If item.NodeInfo.Size = length Then
                Return New TypeFormatInfo(item.NodeInfo.TypeIndex, scope, programId, source)
            End If
        Next
        Return Nothing

    End Function

End Class
End Namespace
