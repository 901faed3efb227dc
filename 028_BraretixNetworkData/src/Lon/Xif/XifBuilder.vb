' Turns an XML device template into XIF description text, and can rebuild template XML from the
' same data. ReadXmlTemplateFile must run first. It files variables into per-category lists and
' properties into NCI, shared or layout-group stores. It then sorts objects and variables, wraps
' shared entries and consecutive-index runs into aggregate properties, and assigns byte offsets.
' BuildXifFile concatenates the header, object, tag and variable definitions with the template and
' value-file sections, which rely on those sort values and offsets. The Set... methods later find
' properties by the same offsets to patch their values, optionally logging changes into a caller's
' sorted dictionary.
Imports System.Xml
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml
Namespace Lon.Xif
   ''' <summary>
   ''' An instance keeps its collections between calls, so reading a second template appends to the
   ''' first unless Clear is called in between.
   ''' </summary>
   Public Class XifBuilder


#Region "Fields definitions"

      ''' <summary>
      ''' Passed as the second argument of Tools.ConvertByteToHexString for each value-file section
      ''' built in GetFileTypeDefinition.
      ''' </summary>
      Private NumberBytesByLine As Integer = 20
      Private m_OutputFileName As String
      ''' <summary>
      ''' One list per enum member, indexed by the enum's numeric value. The constructor sizes the
      ''' array to the member count, so the enum values must run from 0 to n-1 without gaps.
      ''' </summary>
      Private m_ConfigurationProperties As List(Of ConfigurationProperty)()
      ''' <summary>
      ''' Variables by category (such as Nci, Nvi, Nvo and the type-changeable pairs), filled by
      ''' AddNetworkVariable. Each variable also stays in its parent's own list.
      ''' </summary>
      Private m_NetworkVariables As List(Of NetworkVariable)()

      ''' <summary>
      ''' LonMark objects in document order until InitializeLonMarkObjects sorts them. With sorting
      ''' on, their Index values are then rewritten to match list position.
      ''' </summary>
      Private m_LonMarkObjects As List(Of LonMarkObject) = New List(Of LonMarkObject)

      ''' <summary>
      ''' Holds properties that are the same property attached to several owners. The key is either
      ''' the XML SharedKey attribute or a group key plus index from FindSharedGroups. AddSharedCps
      ''' turns each list into one aggregate flagged Shared.
      ''' </summary>
      Private m_SharedConfigurationProperties As New Dictionary(Of String, List(Of ConfigurationProperty))
      ''' <summary>
      ''' Keyed by GetCpGroupKey while reading. FindSharedGroups replaces it with runs of
      ''' consecutive indexes, and AddGroupedCp turns each run into one aggregate flagged Multiple.
      ''' </summary>
      Private m_GroupedConfigurationProperties As New Dictionary(Of String, List(Of ConfigurationProperty))

      ''' <summary>
      ''' Flat list of every non-NCI property from the typed lists, sorted by SortValue. Its order
      ''' sets the line order of the template section.
      ''' </summary>
      Private m_AllFileConfigurationProperties As New List(Of ConfigurationProperty)

      ''' <summary>
      ''' Last byte images built by GetFileTypeDefinition for the read-write, read-only and NCI
      ''' value sections. Each stays unchanged when its section has no properties.
      ''' </summary>
      Private m_WriteableValues As Byte()
      Private m_ReadOnlyValues As Byte()
      Private m_NvValues As Byte()

      Private m_XifManager As XifManager
      ''' <summary>
      ''' When False, objects and variables are still sorted, but by the index-based sort values set
      ''' while reading. In that case objects keep their Index, the typed property lists stay in
      ''' insertion order, no offset pass runs, and value buffers come from
      ''' GetDefaultValueDefinitionWithoutSort.
      ''' </summary>
      Private m_Sorted As Boolean = True
#End Region

#Region "Properties definitions"
      Public ReadOnly Property Sorted() As Boolean
         Get
            Return m_Sorted
         End Get
      End Property

      Public Property XifManager() As XifManager
         Get
            Return m_XifManager
         End Get
         Set(value As XifManager)
            m_XifManager = value
         End Set
      End Property

      Public ReadOnly Property AllFileConfigurationProperties() As List(Of ConfigurationProperty)
         Get
            Return m_AllFileConfigurationProperties
         End Get
      End Property

      Public ReadOnly Property LonMarkObjects() As List(Of LonMarkObject)
         Get
            Return m_LonMarkObjects
         End Get
      End Property

      Public ReadOnly Property SharedConfigurationProperties() As Dictionary(Of String, List(Of ConfigurationProperty))
         Get
            Return m_SharedConfigurationProperties
         End Get
      End Property

      Public ReadOnly Property GroupedConfigurationProperties() As Dictionary(Of String, List(Of ConfigurationProperty))
         Get
            Return m_GroupedConfigurationProperties
         End Get
      End Property

      ''' <summary>
      ''' Default member, so an instance can be indexed directly by category, e.g.
      ''' builder(NetworkVariableType.Nci).
      ''' </summary>
      Default Public ReadOnly Property NetworkVariables(index As NetworkVariableType) As List(Of NetworkVariable)
         Get
            Return m_NetworkVariables(index)
         End Get
      End Property

      Public ReadOnly Property ConfigurationProperties(index As ConfigurationPropertyType) As List(Of ConfigurationProperty)
         Get
            Return m_ConfigurationProperties(index)
         End Get
      End Property

      ''' <summary>
      ''' Friend accessors over the buffers filled during BuildXifFile. Setting them does not change
      ''' what BuildXifFile emits, because each section reassigns its buffer before converting it.
      ''' </summary>
      Friend Property WriteableValues As Byte()
         Get
            Return m_WriteableValues
         End Get
         Set(value As Byte())
            m_WriteableValues = value
         End Set
      End Property

      Friend Property ReadOnlyValues As Byte()
         Get
            Return m_ReadOnlyValues
         End Get
         Set(value As Byte())
            m_ReadOnlyValues = value
         End Set
      End Property

      Friend Property NvValues As Byte()
         Get
            Return m_NvValues
         End Get
         Set(value As Byte())
            m_NvValues = value
         End Set
      End Property
#End Region

#Region "Default members definitions"
      ''' <summary>
      ''' sorting becomes the Sorted flag for the object's lifetime; the read path and value-buffer
      ''' building both branch on it.
      ''' </summary>
      Public Sub New(value As XifManager, sorting As Boolean)
         Me.XifManager = value
         m_Sorted = sorting

         ' Every category gets an empty list up front, so the indexed properties never return
         ' Nothing, even for categories the template never fills.
         Dim nt As Integer = [Enum].GetValues(GetType(NetworkVariableType)).Length
         ReDim m_NetworkVariables(nt - 1)
         For i As Integer = 0 To nt - 1
            m_NetworkVariables(i) = New List(Of NetworkVariable)
         Next

         nt = [Enum].GetValues(GetType(ConfigurationPropertyType)).Length
         ReDim m_ConfigurationProperties(nt - 1)
         For i As Integer = 0 To nt - 1
            m_ConfigurationProperties(i) = New List(Of ConfigurationProperty)
         Next
      End Sub

      ''' <summary>
      ''' Returns the whole description as one string. If any step throws, it logs the error and
      ''' returns an empty string, so partial output is discarded.
      ''' </summary>
      Public Function BuildXifFile() As String
         Dim retValue As String
         Try
            ' Runs first because, for firmware-loaded data, it rebuilds the NCI lists that the NCI
            ' value section below reads.
            InitializeCollection()

            ' The header definition is a format string whose {0} receives the current year as four
            ' digits.
            retValue = String.Format(XifManager.XifFile.GetHeaderDefinition, Date.Now.ToString("yyyy"))
            retValue &= GetLonMarkObjectDefinition(True)
            retValue &= GetMessageTagDefinition()
            retValue &= GetNetworkVariableDefinition()
            ' The template section comes first, then the read-write, read-only and NCI value
            ' sections. Each value section also stores its byte image in the matching field.
            retValue &= GetFileTypeDefinition(FileType.Template)
            retValue &= GetFileTypeDefinition(FileType.ReadWriteConfigurationProperty)
            retValue &= GetFileTypeDefinition(FileType.ReadOnlyConfigurationProperty)
            retValue &= GetFileTypeDefinition(FileType.NetworkVariableConfigurationProperty)


         Catch ex As Exception
            ErrorManager.LogError(New Exception(String.Format("An error occurred while building xif file. The error was:"), ex))
            Return String.Empty
         End Try
         Return retValue
      End Function

      Public Function BuildXml() As String
         ' Clearing before copying lets the method be called repeatedly without duplicating
         ' entries in the XifFile collections.
         Me.XifManager.XifFile.LonMarkObjects.Clear()
         Me.XifManager.XifFile.NetworkVariables.Clear()
         Me.XifManager.XifFile.ConfigurationProperties.Clear()

         For Each item As LonMarkObject In Me.LonMarkObjects
            Me.XifManager.XifFile.LonMarkObjects.Add(item)
         Next
         ' Variables are appended category by category in enum order, each category in its current
         ' sorted order.
         For Each var As NetworkVariableType In [Enum].GetValues(GetType(NetworkVariableType))
            For Each item As NetworkVariable In Me.NetworkVariables(var)
               Me.XifManager.XifFile.NetworkVariables.Add(item)
            Next
         Next

         Dim builder As New XmlTemplateBuilder
         Return builder.BuildXml(Me.XifManager.XifFile)

      End Function
#End Region

      ''' <summary>
      ''' Acts only when data came from firmware XML. The NCI variable and NCI property lists are
      ''' rebuilt from the manager's variables, taking those flagged as configuration properties, so
      ''' earlier NCI entries are discarded.
      ''' </summary>
      Private Sub InitializeCollection()
         If Me.XifManager.LoadedFromFirmwareXml = True Then
            Me.NetworkVariables(NetworkVariableType.Nci).Clear()
            Me.ConfigurationProperties(ConfigurationPropertyType.VariableNci).Clear()

            For Each nv As NetworkVariable In Me.XifManager.NetworkVariables
               If nv.IsConfigurationProperty = True Then
                  ' Re-pointing File at the current XifFile ties each reused variable to the file
                  ' being built.
                  nv.File = Me.XifManager.XifFile
                  Me.NetworkVariables(NetworkVariableType.Nci).Add(nv)
                  Me.ConfigurationProperties(ConfigurationPropertyType.VariableNci).Add(nv.ConfigurationProperty)
               End If
            Next
         End If
      End Sub

      ''' <summary>
      ''' Returns False when the document has no DeviceTemplate root element; malformed XML makes
      ''' LoadXml throw instead. The file name is set even when False is returned.
      ''' </summary>
      Public Function ReadXmlTemplateFile(xml As String, path As String) As Boolean
         Dim xmlDocument As New XmlDocument
         xmlDocument.LoadXml(xml)

         ' Keeps only the base name and forces the extension, e.g. "boiler.xml" becomes
         ' "boiler.xif".
         Me.XifManager.XifFile.Name = IO.Path.GetFileNameWithoutExtension(path) & ".xif"

         Dim templates As XmlElement = CType(xmlDocument.SelectSingleNode("DeviceTemplate"), XmlElement)
         If templates Is Nothing Then
            Return False
         Else
            ' Order matters here. Objects are renumbered before AddSharedCps and AddGroupedCp copy
            ' their Index into aggregate Indexes. FindSharedGroups must move duplicate indexes
            ' into the shared dictionary before the aggregates are built. The sort and offset pass
            ' runs last, over the final lists.
            ReadTemplate(templates)
            InitializeLonMarkObjects()
            InitializeNetworkVariables()
            ' The result replaces the field, since FindSharedGroups clears the dictionary it was
            ' given.
            m_GroupedConfigurationProperties = FindSharedGroups(Me.GroupedConfigurationProperties)
            AddSharedCps()
            AddGroupedCp()
            ConnectNciCp()
            InitializeConfigurationProperties()

            ' Both counts are taken after the whole template has been read, so they cover every
            ' variable and tag it declared.
            Me.XifManager.XifFile.StaticNetworkVariableDeclarationsNumber = GetNetworkVariablesMaxNumber()
            Me.XifManager.XifFile.MessageTagsNumber = Me.XifManager.XifFile.MessageTags.Count
            Return True
         End If
      End Function

      ''' <summary>
      ''' Sums the category list sizes. AddNetworkVariable puts each variable into one category list
      ''' only, so a variable held both by a parent and by a category is counted once.
      ''' </summary>
      Private Function GetNetworkVariablesMaxNumber() As Integer
         Dim retValue As Integer = 0
         For Each type As NetworkVariableType In [Enum].GetValues(GetType(NetworkVariableType))
            retValue += Me.NetworkVariables(type).Count
         Next
         Return retValue
      End Function

#Region "ReadtThe xml template file"

#Region "ReadConfigurationProperty and Variables"

      ''' <summary>
      ''' Links each NCI variable to the stored NCI property with the same name (case-sensitive
      ''' comparison). The stored property replaces the instance ReadNciConfigurationProperty built,
      ''' and its owning object's index is recorded. Per property, only the first variable with a
      ''' matching name is linked.
      ''' </summary>
      Private Sub ConnectNciCp()
         For Each cp As ConfigurationProperty In Me.ConfigurationProperties(ConfigurationPropertyType.VariableNci)
            For Each nv As NetworkVariable In Me.NetworkVariables(NetworkVariableType.Nci)
               If nv.ConfigurationProperty.Name.Equals(cp.Name) = True Then
                  nv.ConfigurationProperty = cp
                  ' The next free position becomes the key, so indexes accumulate under 0, 1, 2 as
                  ' more variables link. cp.Parent has to be a LonMarkObject here, or the cast
                  ' throws.
                  nv.ConfigurationProperty.Indexes.Add(nv.ConfigurationProperty.Indexes.Count, CType(cp.Parent, LonMarkObject).Index)
                  Exit For
               End If
            Next
         Next
      End Sub

      ''' <summary>
      ''' Reads the root element's attributes and hands its LMOS, NVS and TAGS children to the
      ''' object, variable and tag readers.
      ''' </summary>
      Private Sub ReadTemplate(item As XmlElement)
         ' A shared static switch on ConfigurationProperty, set before any property is created
         ' below.
         ConfigurationProperty.LoadingMode = "Xif"
         Dim usage As String = XmlTools.GetAttributeValue("usage", item, "")
         ' The program ID and alias count are taken only from templates whose usage attribute is
         ' absent or empty.
         If usage = "" Then
            Me.XifManager.XifFile.ProgramId = New ProgramIdInfo(XmlTools.GetAttributeValue("programId", item))
            Me.XifManager.XifFile.NetworkVariableAliasTableEntriesNumber = XmlTools.GetAttributeValue("aliasCount", item)
         End If
         ReadLonMarkObjects(item.SelectNodes("LMOS/LMO"), 0)
         ' Device-level variables get the XifFile as parent and object number -1, which separates
         ' them from object members.
         ReadNetworkVariables(Me.XifManager.XifFile.NetworkVariables, item.SelectNodes("NVS/NV"), Me.XifManager.XifFile, 0, -1)
         ReadMessageTags(item.SelectNodes("TAGS/TAG"), 0)
         ' Only the exact lowercase value "true" gives 6; anything else, including a missing
         ' attribute, gives 0.
         Me.XifManager.XifFile.ApplicationType = IIf(XmlTools.GetAttributeValue("hosted", item) = "true", 6, 0)
         ' The guidelines attribute must parse as a Version such as "3.4"; the Version constructor
         ' throws otherwise.
         Me.XifManager.XifFile.GuidelinesVersion = New Version(XmlTools.GetAttributeValue("guidelines", item))
         Me.XifManager.XifFile.SelfDocumentation = XmlTools.GetAttributeValue("selfDoc", item)
      End Sub

      ''' <summary>
      ''' Applies each LINES/LINE element to the header fields through ReadFileHead.
      ''' </summary>
      Private Sub ReadFileHeads(root As XmlElement)
         For Each line As XmlElement In root.SelectNodes("LINES/LINE")
            ReadFileHead(line)
         Next
      End Sub

      Private Sub ReadFileHead(root As XmlElement)
         ' The index attribute picks a header line, and the enum linked to that line through
         ' LinkTypeAttribute lists its fields.
         Dim headLinieIndex As XifHeadLine = XmlTools.GetAttributeValue("index", root)
         For Each e As [Enum] In [Enum].GetValues(Tools.GetEnumMemberAttribute(Of LinkTypeAttribute)(headLinieIndex).LinkedType)
            Dim field As Field = Me.XifManager.XifFile.HeaderLines(headLinieIndex)(Convert.ToInt32(e))
            ' Each field reads the attribute named after its enum member and keeps the field's
            ' default when the attribute is absent.
            Dim value As String = XmlTools.GetAttributeValue(e.ToString, root, field.DefaultValue.ToString)
            field.Value = value
         Next
      End Sub

      ''' <summary>
      ''' Appends each parsed object to LonMarkObjects in document order; version is passed down
      ''' unchanged.
      ''' </summary>
      Private Sub ReadLonMarkObjects(items As XmlNodeList, version As Integer)
         'Version  0 -> first read compatibility base on firmware version
         'Version  1 -> first read base on xif firmware
         For Each item As XmlElement In items
            LonMarkObjects.Add(ReadLonMarkObject(item, version))
         Next
      End Sub

      Private Function ReadLonMarkObject(item As XmlElement, version As Integer) As LonMarkObject
         Dim retValue As New LonMarkObject(Me.XifManager.XifFile, XmlTools.GetAttributeValue("index", item), XmlTools.GetAttributeValue("typeIndex", item))
         retValue.Name = XmlTools.GetAttributeValue("name", item)
         retValue.ProgrammaticName = retValue.Name
         ' SortKey is the Index padded to three digits, e.g. index 7 gives "007". It also seeds
         ' SortValue until sorting rebuilds it.
         retValue.SortKey = retValue.Index.ToString("000")
         retValue.SortValue = retValue.SortKey

         ' Member variables land in the object's own list and, through ReadNetworkVariables, in
         ' the category lists. Properties read here get object scope with the object as parent.
         ReadNetworkVariables(retValue.NetworkVariables, item.SelectNodes("NVS/NV"), retValue, version, retValue.Index)
         ReadConfigurationProperties(item.SelectNodes("CPS/CP"), ConfigPropertyObjectScope.Object, retValue, version)
         Return retValue
      End Function

      ''' <summary>
      ''' Each variable ends up in two places: the list passed in, and a category list through
      ''' AddNetworkVariable.
      ''' </summary>
      Private Sub ReadNetworkVariables(nvs As List(Of NetworkVariable), items As XmlNodeList, parent As Object, version As Integer, objectNumber As Integer)
         'Version 0 -> read base on firmware version
         'Version 1 -> read base on xif version
         For Each item As XmlElement In items
            Dim nv As NetworkVariable = ReadNetworkVariable(item, version)
            ' The position in the target list before the add, so members are numbered 0, 1, 2
            ' within their parent.
            nv.LonMarkMemberIndex = nvs.Count
            nv.LonMarkObjectNumber = objectNumber
            nv.Parent = parent
            nvs.Add(nv)
            AddNetworkVariable(nv)
         Next

      End Sub

      ''' <summary>
      ''' Five-way split. Any NCI goes to Nci regardless of direction. Other variables go to the
      ''' input or output list, using the type-changeable variants when ChangeableType is set.
      ''' </summary>
      Friend Sub AddNetworkVariable(nv As NetworkVariable)
         If nv.IsConfigurationProperty = True Then
            NetworkVariables(NetworkVariableType.Nci).Add(nv)
         Else
            If nv.ChangeableType = True Then
               NetworkVariables(IIf(nv.Direction = NetworkVariableDirection.Input, NetworkVariableType.NviTypeChangeable, NetworkVariableType.NvoTypeChangeable)).Add(nv)
            Else
               NetworkVariables(IIf(nv.Direction = NetworkVariableDirection.Input, NetworkVariableType.Nvi, NetworkVariableType.Nvo)).Add(nv)
            End If
         End If
      End Sub

      ''' <summary>
      ''' Precedence is the NCI file index first, then an explicit SharedKey, then the layout group
      ''' key. A property with an NCI file index therefore never enters the shared dictionary here,
      ''' even if it has a SharedKey.
      ''' </summary>
      Private Sub StoreConfigurationProperty(cp As ConfigurationProperty)
         If cp.FileIndex = ConfigurationPropertyFileIndex.Nci Then
            ConfigurationProperties(ConfigurationPropertyType.VariableNci).Add(cp)
         ElseIf String.IsNullOrEmpty(cp.SharedKey) = False Then
            AddConfigurationProperty(cp.SharedKey, cp, Me.SharedConfigurationProperties)
         Else
            AddConfigurationProperty(GetCpGroupKey(cp), cp, Me.GroupedConfigurationProperties)
         End If
         ' SortKey is the running total after the insert, i.e. the property's 1-based reading
         ' order across the three stores; the third property read gets 3.
         cp.SortKey = GetTotalCount()
      End Sub

      ''' <summary>
      ''' Counts entries across the shared lists, the grouped lists and the NCI list, which are the
      ''' stores StoreConfigurationProperty fills while reading.
      ''' </summary>
      Private Function GetTotalCount() As Integer
         Dim retValue As Integer = 0
         For Each item As List(Of ConfigurationProperty) In m_SharedConfigurationProperties.Values
            retValue += item.Count
         Next
         For Each item As List(Of ConfigurationProperty) In m_GroupedConfigurationProperties.Values
            retValue += item.Count
         Next

         retValue += Me.ConfigurationProperties(ConfigurationPropertyType.VariableNci).Count
         Return retValue
      End Function

      ''' <summary>
      ''' Properties share a group only when scope, type index, type scope, length and inherited
      ''' flag all match, since the key joins those five values with colons.
      ''' </summary>
      Private Function GetCpGroupKey(cp As ConfigurationProperty) As String
         Return String.Format("{0}:{1}:{2}:{3}:{4}", cp.ObjectScope.ToString, cp.TypeIndex, cp.TypeScope, cp.Length, cp.Inherited.ToString)
      End Function

      ''' <summary>
      ''' Splits each layout group by property Index. An index held by more than one property moves
      ''' all of them to the shared dictionary under key plus index. The remaining single-owner
      ''' indexes form runs of consecutive values; a gap starts a new run, keyed by key plus the
      ''' run's first index.
      ''' </summary>
      Private Function FindSharedGroups(dic As Dictionary(Of String, List(Of ConfigurationProperty))) As Dictionary(Of String, List(Of ConfigurationProperty))
         ' A SortedDictionary orders the buckets by Index, so runs are detected in ascending
         ' order.
         Dim tempDic As New SortedDictionary(Of Integer, List(Of ConfigurationProperty))
         Dim tempItem As List(Of ConfigurationProperty)
         Dim retValue As New Dictionary(Of String, List(Of ConfigurationProperty))

         For Each key As String In dic.Keys
            Dim group As List(Of ConfigurationProperty) = dic(key)
            tempDic.Clear()
            For Each cp As ConfigurationProperty In group
               If tempDic.ContainsKey(cp.Index) = False Then
                  tempDic(cp.Index) = New List(Of ConfigurationProperty)
               End If
               tempDic(cp.Index).Add(cp)
            Next

            tempItem = New List(Of ConfigurationProperty)
            Dim current As ConfigurationProperty = Nothing
            Dim previous As ConfigurationProperty = Nothing
            ' previous only advances on single-owner indexes. For indexes 3, 4, 4, 5 and 8, both
            ' index-4 properties become shared, and 3, 5 and 8 each form their own run, because 3
            ' + 1 is not 5 and 5 + 1 is not 8.
            For Each itemValue As List(Of ConfigurationProperty) In tempDic.Values
               current = itemValue(0)
               If itemValue.Count > 1 Then
                  For Each cp As ConfigurationProperty In itemValue
                     cp.SharedKey = key & CStr(cp.Index)
                     AddConfigurationProperty(cp.SharedKey, cp, Me.SharedConfigurationProperties)
                  Next
               Else
                  If previous IsNot Nothing AndAlso previous.Index + 1 <> current.Index Then
                     retValue.Add(key & CStr(tempItem(0).Index), tempItem)
                     tempItem = New List(Of ConfigurationProperty)
                  End If
                  previous = current
                  tempItem.Add(current)
               End If
            Next
            ' Closes the last open run of the group.
            If tempItem.Count > 0 Then
               retValue.Add(key & CStr(tempItem(0).Index), tempItem)
               tempItem = New List(Of ConfigurationProperty)
            End If
         Next

         ' The input dictionary is emptied; callers keep only the returned one.
         dic.Clear()
         Return retValue
      End Function

      ''' <summary>
      ''' Files an aggregate into the typed list chosen by file index and, for read-write and
      ''' read-only files, by object scope.
      ''' </summary>
      Private Sub AddConfigurationProperty(cp As ConfigurationProperty)
         Dim varType As ConfigurationPropertyType
         Select Case cp.FileIndex
            Case ConfigurationPropertyFileIndex.Nci
               varType = ConfigurationPropertyType.VariableNci
            Case ConfigurationPropertyFileIndex.ReadAndWrite
               Select Case cp.ObjectScope
                  Case ConfigPropertyObjectScope.Device
                     varType = ConfigurationPropertyType.Device
                  Case ConfigPropertyObjectScope.Object
                     varType = ConfigurationPropertyType.Object
                  Case ConfigPropertyObjectScope.Variable
                     varType = ConfigurationPropertyType.Variable
               End Select
            Case ConfigurationPropertyFileIndex.ReadOnly
               Select Case cp.ObjectScope
                  Case ConfigPropertyObjectScope.Device
                     varType = ConfigurationPropertyType.DeviceReadOnly
                  Case ConfigPropertyObjectScope.Object
                     varType = ConfigurationPropertyType.ObjectReadOnly
                  Case ConfigPropertyObjectScope.Variable
                     varType = ConfigurationPropertyType.VariableReadOnly
               End Select
         End Select
         Me.ConfigurationProperties(varType).Add(cp)
      End Sub

      ''' <summary>
      ''' Gets or creates the list for key, then appends; duplicates are kept.
      ''' </summary>
      Private Sub AddConfigurationProperty(key As String, cp As ConfigurationProperty, items As Dictionary(Of String, List(Of ConfigurationProperty)))
         If items.ContainsKey(key) = False Then
            items.Add(key, New List(Of ConfigurationProperty))
         End If
         items(key).Add(cp)
      End Sub

      ''' <summary>
      ''' Builds one variable from its NV element, including its own property list.
      ''' </summary>
      Private Function ReadNetworkVariable(item As XmlElement, version As Integer) As NetworkVariable
         'Version 0 -> read base on firmware version
         'Version 1 -> read base on xif version
         Dim retValue As New NetworkVariable(Me.XifManager.XifFile, "")

         retValue.ProgrammaticName = XmlTools.GetAttributeValue("name", item)
         retValue.Name = retValue.ProgrammaticName
         retValue.DisplayName = XmlTools.GetAttributeValue("displayName", item, String.Empty)

         retValue.Synchronized = XmlTools.GetAttributeValue("synchronized", item, "false").Equals("true")
         ' Flags are hex digits without a prefix, e.g. "1A" becomes &H1A, which is 26. The
         ' attribute must hold hex digits for CInt to succeed.
         retValue.Flags = CType(CInt("&H" & XmlTools.GetAttributeValue("flags", item)), VariableFlags)
         retValue.Index = XmlTools.GetAttributeValue("index", item)
         retValue.ChangeableType = XmlTools.GetAttributeValue("changeableType", item, retValue.ChangeableType) = "true"
         retValue.IsConfigurationProperty = XmlTools.GetAttributeValue("isNci", item, retValue.IsConfigurationProperty) = "true"
         retValue.TypeScope = CType(XmlTools.GetAttributeValue("typeScope", item, 0), FileScope)

         retValue.TypeProgramId = XmlTools.GetAttributeValue("typeProgramId", item, "")

         ' For NCI variables, the type comes from the typeIndex attribute when it is present and
         ' non-negative. Otherwise type index and scope are copied from the NCI property, and the
         ' program ID comes from cpTypeProgramId.
         If retValue.IsConfigurationProperty = True Then
            retValue.ConfigurationProperty = ReadNciConfigurationProperty(item)
            Dim typeIndex As Integer = XmlTools.GetAttributeValue("typeIndex", item, -1)
            If typeIndex >= 0 Then
               retValue.TypeIndex = typeIndex
            Else
               retValue.TypeIndex = retValue.ConfigurationProperty.TypeIndex
               retValue.TypeScope = retValue.ConfigurationProperty.TypeScope
               retValue.TypeProgramId = XmlTools.GetAttributeValue("cpTypeProgramId", item, "")
            End If
         Else
            ' The first character is a marker and is stripped. '#' flags a manufacturer-assigned
            ' member, e.g. "#12" gives member number "12" and ManufacturerAssigned True.
            Dim memberNumber As String = XmlTools.GetAttributeValue("memberNumber", item)
            retValue.LonMarkMemberNumber = memberNumber.Substring(1)
            retValue.ManufacturerAssigned = memberNumber.StartsWith("#")
            retValue.TypeIndex = XmlTools.GetAttributeValue("typeIndex", item)
         End If
         ' Any direction other than "input" is treated as output.
         retValue.Direction = IIf(XmlTools.GetAttributeValue("direction", item) = "input", NetworkVariableDirection.Input, NetworkVariableDirection.Output)
         retValue.SetFormat()

         retValue.Length = XmlTools.GetAttributeValue("length", item)
         retValue.MaxLength = XmlTools.GetAttributeValue("maxLength", item)

         ' Variable-scope properties take this variable as parent and go through
         ' StoreConfigurationProperty, just like object properties.
         ReadConfigurationProperties(item.SelectNodes("CPS/CP"), ConfigPropertyObjectScope.Variable, retValue, version)

         ' SortKey is the index padded to four digits, e.g. 42 gives "0042";
         ' SetNetworkVariableSortValue later embeds it.
         retValue.SortKey = retValue.Index.ToString("0000")
         retValue.SortValue = retValue.SortKey

         Return retValue
      End Function

      ''' <summary>
      ''' Nothing and empty node lists both return without any effect.
      ''' </summary>
      Private Sub ReadConfigurationProperties(items As XmlNodeList, objectScope As ConfigPropertyObjectScope, parent As Object, version As Integer)
         If items IsNot Nothing Then
            If items.Count = 0 Then Return
            For Each item As XmlElement In items
               Dim cp As ConfigurationProperty = ReadConfigurationProperty(item, objectScope, version)
               cp.Parent = parent
               StoreConfigurationProperty(cp)
            Next
         End If
      End Sub

      ''' <summary>
      ''' The index passed to the constructor is -1 and is replaced by absoluteIndex below. Flags
      ''' are read as hex, as in ReadNetworkVariable.
      ''' </summary>
      Private Function ReadConfigurationProperty(item As XmlElement, objectScope As ConfigPropertyObjectScope, version As Integer) As ConfigurationProperty
         Dim retValue As New ConfigurationProperty(Me.XifManager.XifFile, objectScope, -1, XmlTools.GetAttributeValue("typeScope", item, 0), CType(CInt("&H" & XmlTools.GetAttributeValue("flags", item)), Byte), XmlTools.GetAttributeValue("length", item), XmlTools.GetAttributeValue("dimension", item, "1"), XmlTools.GetAttributeValue("typeIndex", item))
         retValue.SharedKey = XmlTools.GetAttributeValue("SharedKey", item)
         retValue.Name = XmlTools.GetAttributeValue("name", item)
         retValue.Offset = XmlTools.GetAttributeValue("offset", item)

         retValue.FileIndex = CType(XmlTools.GetAttributeValue("fileIndex", item), ConfigurationPropertyFileIndex)
         retValue.Index = XmlTools.GetAttributeValue("absoluteIndex", item)
         retValue.Inherited = XmlTools.GetAttributeValue("inherited", item, "false") = "true"
         ' Overwrites the length given to the constructor; only here does it default to 2.
         retValue.Length = XmlTools.GetAttributeValue("length", item, 2)
         retValue.RawValue = XmlTools.GetAttributeValue("defaultValue", item, 0)
         retValue.TypeScope = CType(XmlTools.GetAttributeValue("typeScope", item, 0), FileScope)
         ' Six-digit padding of the absolute index, e.g. 15 gives "000015". Aggregates get their
         ' own sort value later.
         retValue.SortValue = retValue.Index.ToString("000000")
         AddCpElements(retValue)
         Return retValue
      End Function

      ''' <summary>
      ''' An array property gets one element per dimension slot, each starting with the parent's raw
      ''' default, e.g. dimension 3 gives three elements. Scalar properties keep their Elements list
      ''' as it is.
      ''' </summary>
      Private Sub AddCpElements(item As ConfigurationProperty)
         If item.Dimension > 1 Then
            item.Elements.Clear()
            For i As Integer = 0 To item.Dimension - 1
               Dim array As New ConfigurationProperty(item.Line)
               array.RawValue = item.RawValue
               item.Elements.Add(array)
            Next
         End If
      End Sub
      ''' <summary>
      ''' NCI properties are described on the NV element itself through cp-prefixed attributes.
      ''' maxLength serves as the length, and offset, fileIndex and the default value fall back to
      ''' 0.
      ''' </summary>
      Private Function ReadNciConfigurationProperty(item As XmlElement) As ConfigurationProperty
         Dim cpTypeIndex As String = XmlTools.GetAttributeValue("cpTypeIndex", item)

         Dim retValue As New ConfigurationProperty(Me.XifManager.XifFile, ConfigPropertyObjectScope.Variable, -1, XmlTools.GetAttributeValue("cpTypeScope", item, 0), CType(CInt("&H" & XmlTools.GetAttributeValue("cpFlags", item)), Byte), XmlTools.GetAttributeValue("maxLength", item), XmlTools.GetAttributeValue("dimension", item, "1"), XmlTools.GetAttributeValue("cpTypeIndex", item, 0))
         retValue.Name = XmlTools.GetAttributeValue("cpName", item)
         retValue.Offset = XmlTools.GetAttributeValue("offset", item, 0)
         retValue.FileIndex = XmlTools.GetAttributeValue("fileIndex", item, 0)
         retValue.RawValue = XmlTools.GetAttributeValue("cpDefaultValue", item, 0)

         Return retValue
      End Function
#End Region

      ''' <summary>
      ''' Tags are appended straight to the XifFile in document order, and GetMessageTagDefinition
      ''' emits them in that order.
      ''' </summary>
      Private Sub ReadMessageTags(items As XmlNodeList, version As Integer)
         'Version  0   -> first read compatibility base on firmware version
         '        1    -> first read base on xif firmware
         Dim increment As Integer = 0
         For Each item As XmlElement In items
            Me.XifManager.XifFile.MessageTags.Add(ReadMessageTag(item))
         Next
      End Sub

      Private Function ReadMessageTag(item As XmlElement) As MessageTag
         Dim retValue As New MessageTag(XmlTools.GetAttributeValue("name", item), XmlTools.GetAttributeValue("bindable", item, "false") = "true", XmlTools.GetAttributeValue("direction", item), XmlTools.GetAttributeValue("index", item, 0))
         ' Tags without a sortKey attribute get "9999".
         retValue.SortKey = XmlTools.GetAttributeValue("sortKey", item, "9999")
         Return retValue
      End Function
#End Region


#Region "Network variables"
      ''' <summary>
      ''' With sorting on, composite sort values are built first. Otherwise the lists are sorted on
      ''' the four-digit index values set during reading.
      ''' </summary>
      Private Sub InitializeNetworkVariables()
         If Me.Sorted = True Then SetNetworkVariablesSortValue()
         SortNetworkVariables()
      End Sub

      ''' <summary>
      ''' Builds a fixed-layout key so that a plain string sort orders variables by category (0 for
      ''' NCI, otherwise direction value plus 1), then four-character SortKey, direction flag, total
      ''' size, name prefix and trailing name number. Later parts only decide between variables
      ''' whose earlier parts are equal.
      ''' </summary>
      Private Sub SetNetworkVariableSortValue(nv As NetworkVariable)
         Dim data(5) As String
         Dim sKey As String = "0000" & nv.SortKey
         ' Keeps the last four characters after left-padding, e.g. "0042" stays "0042" and "12345"
         ' becomes "2345".
         data(1) = sKey.Substring(sKey.Length - "0000".Length)
         data(0) = IIf(nv.IsConfigurationProperty, "0", CInt(nv.Direction) + 1)
         ' Names ending in a digit are split into the prefix from Tools.GetStringPrefix and the
         ' remaining number. If the prefix of "nviTemp2" is "nviTemp", the number part is "0002".
         If nv.Name Like "*#" Then
            Dim name As String = Tools.GetStringPrefix(nv.Name)
            ' Pads or cuts the prefix to exactly 17 characters, so names equal in their first 17
            ' characters tie on this part.
            data(4) = (name & "00000000000000000").Substring(0, "00000000000000000".Length)
            data(5) = CInt(nv.Name.Substring(name.Length)).ToString("0000")
         Else
            data(4) = (nv.Name & "00000000000000000").Substring(0, "00000000000000000".Length)
            data(5) = "0000"
         End If

         If nv.ChangeableType = True Then
            ' Non-changeable inputs get 0 and outputs get 1; type-changeable variables use the
            ' reverse.
            data(2) = IIf(nv.Direction = NetworkVariableDirection.Input, 1, 0)
         Else
            data(2) = IIf(nv.Direction = NetworkVariableDirection.Input, 0, 1)
         End If
         ' Size as three digits, e.g. length 2 and dimension 4 give "008".
         data(3) = (nv.Length * nv.Dimension).ToString("000")

         nv.SortValue = Join(data, "")
      End Sub

      Private Sub SetNetworkVariablesSortValue()
         For Each var As NetworkVariableType In [Enum].GetValues(GetType(NetworkVariableType))
            For Each nv As NetworkVariable In Me.NetworkVariables(var)
               SetNetworkVariableSortValue(nv)
            Next
         Next
      End Sub

      ''' <summary>
      ''' Each category list is sorted on its own, so variables never move between categories.
      ''' </summary>
      Private Sub SortNetworkVariables()
         Dim comparison As New ComparisonIndexedString(Of NetworkVariable)("SortValue")
         For Each var As NetworkVariableType In [Enum].GetValues(GetType(NetworkVariableType))
            Me.NetworkVariables(var).Sort(comparison)
         Next
      End Sub

      ''' <summary>
      ''' Numbers variables consecutively across categories in enum order. startIndex is ByRef, so
      ''' the count continues: two variables in the first list and three in the next get 0, 1 and
      ''' then 2, 3, 4.
      ''' </summary>
      Private Sub SetNetworkVaroablesIndex()
         Dim startIndex As Long = 0
         For Each var As NetworkVariableType In [Enum].GetValues(GetType(NetworkVariableType))
            SetNetworkVaroablesIndexByIndex(startIndex, Me.NetworkVariables(var))
         Next
      End Sub

      Private Sub SetNetworkVaroablesIndexByIndex(ByRef startIndex As Long, items As List(Of NetworkVariable))
         For Each nv As NetworkVariable In items
            nv.Index = startIndex
            startIndex += 1
         Next
      End Sub

      ''' <summary>
      ''' Firmware-loaded data is emitted table by table from the manager's NvTable. Template data
      ''' is gathered from all categories and emitted in ascending Index.
      ''' </summary>
      Private Function GetNetworkVariableDefinition() As String
         Dim retvalue As String = String.Empty
         If Me.XifManager.LoadedFromFirmwareXml = True Then
            For Each table As TableNetworkVariable In Me.XifManager.NvTable.Values
               For Each nv As NetworkVariable In table.Items
                  nv.File = Me.XifManager.XifFile
                  retvalue &= nv.GetVariableDefinition
               Next
            Next
         Else
            Dim items As New List(Of NetworkVariable)

            For Each var As NetworkVariableType In [Enum].GetValues(GetType(NetworkVariableType))
               For Each item As NetworkVariable In Me.NetworkVariables(var)
                  ' Overwrites each variable's SortValue with its four-digit Index, replacing the
                  ' composite key from SetNetworkVariableSortValue.
                  item.SortValue = item.Index.ToString("0000")
                  items.Add(item)
               Next
            Next
            Dim comparison As New ComparisonIndexedString(Of NetworkVariable)("SortValue")
            items.Sort(comparison)
            retvalue = GetNvsDefinition(items)
         End If
         Return retvalue
      End Function

      Private Function GetNvsDefinition(items As List(Of NetworkVariable)) As String
         Dim retValue As String = String.Empty
         For Each nv As NetworkVariable In items
            retValue &= nv.GetVariableDefinition
         Next
         Return retValue
      End Function

#End Region

#Region "LonMark object"
      ''' <summary>
      ''' Renumbering only happens with sorting on. It runs after the sort, so Index follows the new
      ''' order, and the XifFile list is replaced in that order.
      ''' </summary>
      Private Sub InitializeLonMarkObjects()
         If Me.Sorted = True Then SetLonMarkObjectsSortValue()
         SortLonMarkObjects()
         If Me.Sorted = True Then SetLonMarkObjectsIndex()
      End Sub

      Private Sub SetLonMarkObjectsSortValue()
         For Each lmo As LonMarkObject In Me.LonMarkObjects
            SetLonMarkObjectSortValue(lmo, 0)
         Next
      End Sub

      ''' <summary>
      ''' Objects whose TypeIndex equals exceptionIndex get an all-zero key and sort first;
      ''' SetLonMarkObjectsSortValue passes 0. Other keys are a four-character SortKey, a
      ''' 17-character name prefix and a four-digit trailing number, e.g. SortKey "003" and name
      ''' "Sensor" give "0003Sensor000000000000000".
      ''' </summary>
      Private Sub SetLonMarkObjectSortValue(item As LonMarkObject, exceptionIndex As Integer)
         If item.TypeIndex = exceptionIndex Then
            item.SortValue = "0000000000000000000000000"
            Exit Sub
         End If

         Dim sKey As String = "0000" & item.SortKey
         sKey = sKey.Substring(sKey.Length - "0000".Length)

         If item.Name Like "*#" Then
            Dim name As String = Tools.GetStringPrefix(item.Name)
            item.SortValue = sKey & (name & "00000000000000000").Substring(0, "00000000000000000".Length) & CInt(item.Name.Substring(name.Length)).ToString("0000")
         Else
            item.SortValue = sKey & (item.Name & "00000000000000000").Substring(0, "00000000000000000".Length) & "0000"
         End If
      End Sub

      Private Sub SortLonMarkObjects()
         Dim comparison As New ComparisonIndexedString(Of LonMarkObject)("SortValue")

         Me.LonMarkObjects.Sort(comparison)
      End Sub

      ''' <summary>
      ''' Index becomes list position from 0, then the XifFile's object list is rebuilt in the same
      ''' order.
      ''' </summary>
      Private Sub SetLonMarkObjectsIndex()
         Dim index As Integer = 0
         For Each lmo As LonMarkObject In Me.LonMarkObjects
            lmo.Index = index
            index += 1
         Next
         Me.XifManager.XifFile.LonMarkObjects.Clear()
         For Each lmo As LonMarkObject In Me.LonMarkObjects
            Me.XifManager.XifFile.LonMarkObjects.Add(lmo)
         Next
      End Sub

      ''' <summary>
      ''' Builds "&amp;major.minor@", then each object's type index followed directly by its name,
      ''' comma-separated, then ";" and the self-documentation text. For example, guidelines 3.4
      ''' with objects 0 "NodeObject" and 1 "Sensor" give "&amp;3.4@0NodeObject,1Sensor;" followed
      ''' by that text.
      ''' </summary>
      Public Function GetLonMarkObjectDefinition(formated As Boolean) As String
         Dim retValue As String = String.Format("&{0}.{1}@", Me.XifManager.XifFile.GuidelinesVersion.Major, Me.XifManager.XifFile.GuidelinesVersion.Minor)
         Dim separator As String = String.Empty
         For Each lmo As LonMarkObject In Me.LonMarkObjects
            retValue &= String.Format("{0}{1}{2}", separator, lmo.TypeIndex, lmo.Name)
            separator = ","
         Next

         retValue &= ";" & Me.XifManager.XifFile.SelfDocumentation
         If formated = False Then
            Return retValue
         Else
            ' The formatted form is wrapped by Tools.ConvertToMultipleLinesBySixtyCharacters and
            ' followed by two newlines.
            Return String.Format("{1}{0}{0}", Environment.NewLine, Tools.ConvertToMultipleLinesBySixtyCharacters(retValue))
         End If
      End Function

      ''' <summary>
      ''' Concatenates each tag's definition string in list order.
      ''' </summary>
      Private Function GetMessageTagDefinition() As String
         Dim retValue As String = String.Empty
         Dim startSortkey As Long = 0
         Dim increment As Long = 0
         For Each item As MessageTag In Me.XifManager.XifFile.MessageTags
            retValue &= item.GetDefinitionString
         Next

         Return retValue
      End Function
#End Region

#Region "Configuration properties"

      ''' <summary>
      ''' Composite key built from 2 minus the scope's numeric value, a four-character SortKey, the
      ''' type scope, a four-digit type index and a four-digit owner index. The owner is Parent or,
      ''' for an aggregate, the first member's parent. Members get their own keys through recursion.
      ''' </summary>
      Private Sub SetConfigurationPropertySortValue(item As ConfigurationProperty, Optional isSubitem As Boolean = False)
         Dim data(4) As String
         data(0) = 2 - item.ObjectScope
         Dim sKey As String = "0000" & item.SortKey
         data(1) = sKey.Substring(sKey.Length - "0000".Length)
         data(3) = item.TypeIndex.ToString("0000")
         data(2) = CInt(item.TypeScope).ToString
         Select Case item.ObjectScope
            Case ConfigPropertyObjectScope.Device
               data(4) = "0000"
            Case ConfigPropertyObjectScope.Object
               If item.Parent IsNot Nothing Then
                  data(4) = CType(item.Parent, LonMarkObject).Index.ToString("0000")
               ElseIf item.ConfigurationProperties.Count > 0 Then
                  data(4) = CType(item.ConfigurationProperties(0).Parent, LonMarkObject).Index.ToString("0000")
               Else
                  data(4) = "0000"
               End If
            Case ConfigPropertyObjectScope.Variable
               If item.Parent IsNot Nothing Then
                  data(4) = CType(item.Parent, NetworkVariable).Index.ToString("0000")
               ElseIf item.ConfigurationProperties.Count > 0 Then
                  data(4) = CType(item.ConfigurationProperties(0).Parent, NetworkVariable).Index.ToString("0000")
               Else
                  data(4) = "0000"
               End If
         End Select
         If item.ConfigurationProperties.Count > 0 Then
            For Each subitem As ConfigurationProperty In item.ConfigurationProperties
               SetConfigurationPropertySortValue(subitem, True)
            Next
         End If
         item.SortValue = Join(data, "")
      End Sub

      ''' <summary>
      ''' Rebuilds AllFileConfigurationProperties from every typed list except NCI and always sorts
      ''' it. The typed lists themselves are sorted only when Sorted is True.
      ''' </summary>
      Private Sub SetConfigurationPropertiesSortValueAndSort()
         Dim comparison As New ComparisonIndexedString(Of ConfigurationProperty)("SortValue")
         Me.AllFileConfigurationProperties.Clear()
         For Each tested As ConfigurationPropertyType In [Enum].GetValues(GetType(ConfigurationPropertyType))
            For Each item As ConfigurationProperty In Me.ConfigurationProperties(tested)
               If tested <> ConfigurationPropertyType.VariableNci Then
                  Me.AllFileConfigurationProperties.Add(item)
               End If
               If item.ConfigurationProperties.Count > 0 Then
                  ' An aggregate sorts by its first member's Index in four digits, e.g. a first
                  ' member with index 12 gives "0012".
                  item.SortValue = item.ConfigurationProperties(0).Index.ToString("0000")
               End If
            Next
            If Sorted = True Then Me.ConfigurationProperties(tested).Sort(comparison)
         Next
         Me.AllFileConfigurationProperties.Sort(comparison)
      End Sub

      ''' <summary>
      ''' Smallest member Index; an empty list leaves Integer.MaxValue. Used as the buffer key for
      ''' Multiple aggregates.
      ''' </summary>
      Private Function GetMinimumIndex(list As List(Of ConfigurationProperty)) As String
         Dim retValue As Integer = Integer.MaxValue
         For Each item As ConfigurationProperty In list
            retValue = Math.Min(item.Index, retValue)
         Next
         Return retValue
      End Function

      ''' <summary>
      ''' Replaces the typed lists and the flat list with the manager's CpTable entries. Each
      ''' entry's member list is sorted when it has more than one member, and the entry is filed by
      ''' GetConfigurationPropertyType.
      ''' </summary>
      Public Sub InitializeConfigurationPropertiesFirmwareVersion()
         For Each varType As ConfigurationPropertyType In [Enum].GetValues(GetType(ConfigurationPropertyType))
            Me.ConfigurationProperties(varType).Clear()
         Next

         Dim comparison As New ComparisonIndexedString(Of ConfigurationProperty)("SortValue")

         Me.AllFileConfigurationProperties.Clear()
         For Each item As TableConfigurationProperty In Me.XifManager.CpTable.Values
            If item.ConfigurationProperties.Count > 1 Then item.ConfigurationProperties.Sort(comparison)
            Me.AllFileConfigurationProperties.Add(item)
            Me.ConfigurationProperties(GetConfigurationPropertyType(item)).Add(item)
         Next
         Me.AllFileConfigurationProperties.Sort(comparison)
      End Sub

      ''' <summary>
      ''' Maps the read-only flag and object scope to the six typed categories.
      ''' </summary>
      Private Function GetConfigurationPropertyType(value As ConfigurationProperty) As ConfigurationPropertyType
         Dim varType As ConfigurationPropertyType
         If value.IsReadOnly = True Then
            Select Case value.ObjectScope
               Case ConfigPropertyObjectScope.Device
                  Return ConfigurationPropertyType.DeviceReadOnly
               Case ConfigPropertyObjectScope.Object
                  Return ConfigurationPropertyType.ObjectReadOnly
               Case ConfigPropertyObjectScope.Variable
                  Return ConfigurationPropertyType.VariableReadOnly
            End Select
         Else
            Select Case value.ObjectScope
               Case ConfigPropertyObjectScope.Device
                  Return ConfigurationPropertyType.Device
               Case ConfigPropertyObjectScope.Object
                  Return ConfigurationPropertyType.Object
               Case ConfigPropertyObjectScope.Variable
                  Return ConfigurationPropertyType.Variable
            End Select
         End If

         Return varType
      End Function

      ''' <summary>
      ''' Three separate offset spaces, each starting at 0: NCI; read-write variable, object then
      ''' device; and read-only in the same scope order.
      ''' </summary>
      Private Sub SetConfigurationPropertiesOffset()
         SetOffset(ConfigurationPropertyType.VariableNci)
         SetOffset(ConfigurationPropertyType.Variable, ConfigurationPropertyType.Object, ConfigurationPropertyType.Device)
         SetOffset(ConfigurationPropertyType.VariableReadOnly, ConfigurationPropertyType.ObjectReadOnly, ConfigurationPropertyType.DeviceReadOnly)
      End Sub
      ''' <summary>
      ''' Offsets continue across all listed types in order. A Multiple aggregate gives each member
      ''' its own slot of Length times Dimension bytes; other properties take one slot. For variable
      ''' A (length 2), Multiple B with three members of length 1 and dimension 2, then object C: A
      ''' is at 0, B's members at 2, 4 and 6, and C at 8.
      ''' </summary>
      Private Sub SetOffset(ParamArray values() As ConfigurationPropertyType)
         Dim offset As Integer = 0
         For Each itemType As ConfigurationPropertyType In values
            For Each item As ConfigurationProperty In Me.ConfigurationProperties(itemType)
               If item.Multiple = True Then
                  For Each subitem As ConfigurationProperty In item.ConfigurationProperties
                     subitem.Offset = offset
                     offset += (subitem.Length * subitem.Dimension)
                  Next
               Else
                  item.Offset = offset
                  offset += (item.Length * item.Dimension)
               End If

            Next
         Next
      End Sub

      ''' <summary>
      ''' Each shared list becomes one aggregate built from its first member. Indexes maps position
      ''' to the owning object's or variable's Index, and the members go into
      ''' ConfigurationProperties. Device-scope lists add no indexes. The aggregate's SharedKey is
      ''' cleared before filing.
      ''' </summary>
      Private Sub AddSharedCps()
         For Each cps As List(Of ConfigurationProperty) In Me.SharedConfigurationProperties.Values
            Dim indexes As New List(Of Integer)
            Dim globalCp As New ConfigurationProperty(cps(0), -1)
            Select Case globalCp.ObjectScope
               Case ConfigPropertyObjectScope.Object
                  For Each cp As ConfigurationProperty In cps
                     globalCp.Indexes.Add(globalCp.Indexes.Count, CType(cp.Parent, LonMarkObject).Index)
                     globalCp.ConfigurationProperties.Add(cp)
                  Next
               Case ConfigPropertyObjectScope.Variable
                  For Each cp As ConfigurationProperty In cps
                     globalCp.Indexes.Add(globalCp.Indexes.Count, CType(cp.Parent, NetworkVariable).Index)
                     globalCp.ConfigurationProperties.Add(cp)
                  Next
            End Select
            globalCp.Shared = True
            globalCp.SharedKey = ""
            AddConfigurationProperty(globalCp)
         Next
      End Sub

      ''' <summary>
      ''' Wraps each run from FindSharedGroups the same way AddSharedCps does, but flags the
      ''' aggregate Multiple and leaves its SharedKey as copied.
      ''' </summary>
      Private Sub AddGroupedCp()
         For Each cps As List(Of ConfigurationProperty) In Me.GroupedConfigurationProperties.Values
            Dim globalCp As New ConfigurationProperty(cps(0), -1)
            Select Case globalCp.ObjectScope
               Case ConfigPropertyObjectScope.Object
                  For Each cp As ConfigurationProperty In cps
                     globalCp.Indexes.Add(globalCp.Indexes.Count, CType(cp.Parent, LonMarkObject).Index)
                     globalCp.ConfigurationProperties.Add(cp)
                  Next
               Case ConfigPropertyObjectScope.Variable
                  For Each cp As ConfigurationProperty In cps
                     globalCp.Indexes.Add(globalCp.Indexes.Count, CType(cp.Parent, NetworkVariable).Index)
                     globalCp.ConfigurationProperties.Add(cp)
                  Next
            End Select
            globalCp.Multiple = True
            AddConfigurationProperty(globalCp)
         Next
      End Sub

      ''' <summary>
      ''' Emits the template section from the manager's CpTable, after a leading "1.1" line. Entries
      ''' with Items but no members get those items copied in and become Multiple unless Shared.
      ''' Each selection produces one line that starts with a double quote and ends with ";" and a
      ''' newline.
      ''' </summary>
      Private Function GetCpTemplatesDefinitionFirmwareVersion() As String
         Dim retValue As String
         Dim doubleQuote As String = """"
         Dim separator As String = ";" & Environment.NewLine
         retValue = String.Format("{0}1.1{1}", doubleQuote, separator)
         For Each item As TableConfigurationProperty In Me.XifManager.CpTable.Values
            If item.Items.Count > 0 AndAlso item.ConfigurationProperties.Count = 0 Then
               For Each subItem As ConfigurationProperty In item.Items
                  item.ConfigurationProperties.Add(subItem)
               Next
               item.Multiple = Not item.Shared
            End If
            Dim selectionValues As List(Of String()) = GetSelectionValue(item)
            Dim cpDefinitions() As String = item.GetDefinitionStringWithoutSelection
            For Each selectionValue As String() In selectionValues
               ' Definition format 1 is used when the count is empty or at most 1, format 0
               ' otherwise; {0} receives the selection and {1} the count.
               If String.IsNullOrEmpty(selectionValue(1)) OrElse CInt(selectionValue(1)) <= 1 Then
                  retValue &= String.Format("{0}{1}{2}", doubleQuote, String.Format(cpDefinitions(1), selectionValue(0), selectionValue(1)), separator)
               Else
                  retValue &= String.Format("{0}{1}{2}", doubleQuote, String.Format(cpDefinitions(0), selectionValue(0), selectionValue(1)), separator)
               End If
            Next
         Next
         Return retValue
      End Function

      ''' <summary>
      ''' Always delegates to GetCpTemplatesDefinitionXifVersion.
      ''' </summary>
      Public Function GetCpTemplatesDefinition() As String
         Return GetCpTemplatesDefinitionXifVersion()
      End Function

      ''' <summary>
      ''' Same line layout as the firmware variant, but iterates AllFileConfigurationProperties, so
      ''' that list's SortValue order sets the line order.
      ''' </summary>
      Private Function GetCpTemplatesDefinitionXifVersion() As String
         Dim retValue As String
         Dim doubleQuote As String = """"
         Dim separator As String = ";" & Environment.NewLine
         retValue = String.Format("{0}1.1{1}", doubleQuote, separator)
         For Each item As ConfigurationProperty In Me.AllFileConfigurationProperties
            Dim selectionValues As List(Of String()) = GetSelectionValue(item)
            Dim cpDefinitions() As String = item.GetDefinitionStringWithoutSelection
            For Each selectionValue As String() In selectionValues
               If String.IsNullOrEmpty(selectionValue(1)) OrElse CInt(selectionValue(1)) <= 1 Then
                  retValue &= String.Format("{0}{1}{2}", doubleQuote, String.Format(cpDefinitions(1), selectionValue(0), selectionValue(1)), separator)
               Else
                  retValue &= String.Format("{0}{1}{2}", doubleQuote, String.Format(cpDefinitions(0), selectionValue(0), selectionValue(1)), separator)
               End If
            Next
         Next

         Return retValue
      End Function

      ''' <summary>
      ''' Builds one declaration line per property of the given types, sorted by SortValue:
      ''' "&lt;type&gt; &lt;name&gt;[count];" padded to the widest declaration plus two, then a
      ''' comment listing its sd_string definitions. aliasList is modified: an alias is removed once
      ''' emitted.
      ''' </summary>
      Public Function GetCpWithTypeStructure(value() As ConfigurationPropertyType, aliasList As Dictionary(Of String, List(Of ConfigurationProperty))) As String
         Dim retValue As String = String.Empty
         Dim separator As String = String.Empty
         Dim cpStructures As New List(Of String)
         Dim cpDefinitions As New List(Of String)


         Dim lineLength As Integer = 0
         Dim items As New List(Of ConfigurationProperty)

         For Each itemType As ConfigurationPropertyType In value
            For Each item As ConfigurationProperty In Me.ConfigurationProperties(itemType)
               items.Add(item)
            Next
         Next
         Dim comparison As New ComparisonIndexedString(Of ConfigurationProperty)("SortValue")
         items.Sort(comparison)

         For Each item As ConfigurationProperty In items
            ' Aliased properties are emitted only while their alias is still in aliasList, i.e.
            ' only the first one in sort order.
            If String.IsNullOrEmpty(item.Alias) = False AndAlso aliasList.ContainsKey(item.Alias) = False Then Continue For
            Dim selectionValues As List(Of String()) = GetSelectionValue(item)
            Dim cpName As String = String.Empty
            Dim cplength As String
            Dim cpDefinitionStrings() As String = item.GetDefinitionStringWithoutSelection

            ' Inherited properties start their comment with the format name and "(inheriting), ".
            Dim comment As String = IIf(item.Inherited, String.Format("{0} (inheriting), ", item.FormatName), String.Empty)

            For Each selectionValue As String() In selectionValues
               If String.IsNullOrEmpty(selectionValue(1)) OrElse CInt(selectionValue(1)) <= 1 Then
                  comment &= String.Format("{1}sd_string(""{0}"")", String.Format(cpDefinitionStrings(1), selectionValue(0), selectionValue(1)), cpName)
               Else
                  comment &= String.Format("{1}sd_string(""{0}"")", String.Format(cpDefinitionStrings(0), selectionValue(0), selectionValue(1)), cpName)
               End If
               ' cpName is reused as the ", " separator between sd_string entries.
               cpName = ", "
            Next

            If String.IsNullOrEmpty(item.Alias) = False Then
               ' The alias covers all its properties, e.g. an alias with three entries and
               ' dimension 1 gives "alias[3]"; brackets appear only when the count exceeds 1.
               cplength = String.Format(String.Format("{0}{1}", item.Alias, IIf(aliasList(item.Alias).Count * item.Dimension > 1, "[{0}]", "")), aliasList(item.Alias).Count * item.Dimension)
               aliasList.Remove(item.Alias)
            Else
               ' Brackets appear only for Multiple or array properties whose index count times
               ' dimension exceeds 1, e.g. a Multiple aggregate with four indexes gives "name[4]".
               cplength = String.Format(String.Format("{0}{1}", GetCpStructureName(item), IIf((item.Multiple = True OrElse item.Dimension > 1) AndAlso (item.Indexes.Count * item.Dimension > 1), "[{0}]", "")), item.Indexes.Count * item.Dimension)
            End If

            cplength = String.Format("{0} {1};", GetCpTypeName(item), cplength)
            cpStructures.Add(cplength)
            cpDefinitions.Add(comment)
            lineLength = Math.Max(lineLength, cplength.Length)
         Next

         ' Two extra columns keep the comment from touching the longest declaration.
         lineLength += 2

         For i As Integer = 0 To cpStructures.Count - 1
            ' Each line is tab-indented, lines are separated by newlines, and no newline follows
            ' the last one.
            retValue &= String.Format("{0}{1}{2} /* {3} */", separator, vbTab, Tools.GetStringWithFixedLength(lineLength, cpStructures(i), " "c), cpDefinitions(i))
            separator = Environment.NewLine
         Next
         Return retValue
      End Function

      ''' <summary>
      ''' Non-inherited properties use their own format. Inherited ones take the type of the owning
      ''' variable, found through Parent or the first member's parent: its own format when the type
      ''' is fixed, otherwise a table default format when one exists. The owner must be a
      ''' NetworkVariable, since TryCast yields Nothing otherwise.
      ''' </summary>
      Public Shared Function GetCpTypeName(cp As ConfigurationProperty) As String
         Dim tempParent As Object = cp.Parent
         If tempParent Is Nothing AndAlso cp.ConfigurationProperties.Count > 0 Then
            tempParent = cp.ConfigurationProperties(0).Parent
         End If

         If cp.Inherited = True Then
            Dim tempNv As NetworkVariable = TryCast(tempParent, NetworkVariable)
            If tempNv.ChangeableType = False Then
               Return tempNv.Format.TypeName
            ElseIf TypeOf tempNv Is TableNetworkVariable Then
               Return CType(tempNv, TableNetworkVariable).DefaultValueFormat.TypeName
            ElseIf tempNv.Table IsNot Nothing Then
               Return tempNv.Table.DefaultValueFormat.TypeName
            Else
               Return tempNv.Format.TypeName
            End If
         Else
            Return cp.Format.TypeName
         End If
      End Function

      ''' <summary>
      ''' Table properties use their CFileName. Others get a three-letter capitalised prefix when
      ''' owned by an object, then either "&lt;typeIndex&gt;_&lt;length&gt;B" (inherited) or the
      ''' format type name without its first four characters. The result is filtered and prefixed
      ''' with "cp": an inherited variable property with type index 27 and length 2 gives "27_2B",
      ''' then "cpSendOnDelta_2B".
      ''' </summary>
      Public Shared Function GetCpStructureName(cp As ConfigurationProperty) As String
         If TypeOf cp Is TableConfigurationProperty Then
            Return GetCpTableName(CType(cp, TableConfigurationProperty))
         End If

         Dim tempParent As Object = cp.Parent
         If tempParent Is Nothing AndAlso cp.ConfigurationProperties.Count > 0 Then
            tempParent = cp.ConfigurationProperties(0).Parent
         End If
         Dim retValue As String = String.Empty
         If tempParent IsNot Nothing AndAlso TypeOf tempParent Is LonMarkObject Then
            ' Object names need at least three characters, or Substring throws.
            retValue = Tools.GetCapitalName(CType(tempParent, LonMarkObject).Name.Substring(0, 3))
         End If
         If cp.Inherited = True Then
            retValue &= String.Format("{1}_{0}B", cp.Length, cp.TypeIndex)
         Else
            retValue &= Tools.GetCapitalName(cp.Format.TypeName.Substring(4))
         End If

         Return String.Format("cp{0}", FilterStructureName(retValue))
      End Function

      ''' <summary>
      ''' The fixed renames match case-insensitively. Otherwise a leading "Nod" is removed and a
      ''' leading "ProProg" becomes "Program", both checked case-sensitively, e.g. "ProProgId" gives
      ''' "ProgramId".
      ''' </summary>
      Private Shared Function FilterStructureName(value As String) As String
         Dim retValue As String = value
         Select Case value.ToLower
            Case "7_4b"
               retValue = "DefOutput"
            Case "7_31b"
               retValue = "DefOutputDevSpec"
            Case "27_4b"
               retValue = "SendOnDelta_4B"
            Case "27_2b"
               retValue = "SendOnDelta_2B"
            Case "27_31b"
               retValue = "SendOnDelta_31B"
            Case "nodvendorid"
               retValue = "VendorId"
            Case "nodvendorname"
               retValue = "VendorName"
            Case "rtcdst"
               retValue = "DST"
            Case "ncisetpoints"
               retValue = "nciSetpoint"
            Case "proreasonforhalt"
               retValue = "ReasonForHalt"
            Case Else
               If value.StartsWith("Nod") Then
                  retValue = retValue.Substring(3)
               ElseIf value.StartsWith("ProProg") Then
                  retValue = "Program" & retValue.Substring(7)
               End If
         End Select

         Return retValue
      End Function

      Public Shared Function GetCpTableName(cp As TableConfigurationProperty) As String
         Return cp.CFileName
      End Function

      ''' <summary>
      ''' Returns pairs of selection text and element count. Shared and Multiple aggregates get
      ''' their range forms. A device property gets an empty selection; other single properties get
      ''' their Indexes entry at key 0. Both take Dimension as the count.
      ''' </summary>
      Private Function GetSelectionValue(item As ConfigurationProperty) As List(Of String())
         Dim retValue As New List(Of String())
         If item.Shared = True Then
            Return GetSharedSelectionValue(item)
         ElseIf item.Multiple = True Then
            Return GetMultipleSelectionValue(item)
         Else
            If item.ObjectScope = ConfigPropertyObjectScope.Device Then
               retValue.Add(New String() {String.Empty, item.Dimension})
            Else
               retValue.Add(New String() {item.Indexes(0), item.Dimension})
            End If
         End If
         Return retValue
      End Function

      ''' <summary>
      ''' Places each index at its own array position, joins with '.', trims, and squeezes gaps down
      ''' to "..". Indexes 2, 3, 4 give "..2.3.4", then "2.3.4" with no gap, so the result is "2-4"
      ''' with count 1. Indexes 2, 3, 6 give "2.3..6", which has a gap and becomes the list "2.3.6"
      ''' with count Dimension.
      ''' </summary>
      Private Function GetSharedSelectionValue(item As ConfigurationProperty) As List(Of String())
         Dim retValue As List(Of String()) = New List(Of String())
         Const separator1 As Char = "."c
         Const separator2 As Char = "-"c

         Dim values() As String = New String(GetMaxValue(item.Indexes)) {}
         Dim separator As String = String.Empty

         For Each indexValue As Integer In item.Indexes.Values
            values(indexValue) = indexValue.ToString
         Next
         Dim tempValue As String = String.Join(separator1.ToString, values).Trim(separator1)
         ' Repeated replacement turns any longer gap into exactly two separators.
         While tempValue.Contains("" & separator1 & separator1 & separator1)
            tempValue = tempValue.Replace("" & separator1 & separator1 & separator1, "" & separator1 & separator1)
         End While
         If tempValue.IndexOf("" & separator1 & separator1) > 0 Then
            values = tempValue.Replace("" & separator1 & separator1, separator1).Split(separator1)
            tempValue = String.Empty
            For Each value As String In values
               tempValue &= separator & value
               separator = separator1
            Next
            retValue.Add(New String() {tempValue, item.Dimension})
         Else
            Dim startIndex As Integer = CInt(tempValue.Substring(0, tempValue.IndexOf(separator1)))
            Dim endIndex As Integer = CInt(tempValue.Substring(tempValue.LastIndexOf(separator1) + 1))
            retValue.Add(New String() {String.Format("{0}{1}{2}", startIndex.ToString, separator2, endIndex.ToString), IIf(item.Shared, 1, endIndex - startIndex + 1)})
         End If
         Return retValue
      End Function
      ''' <summary>
      ''' Uses the same placement with '/', but gaps become '~' run breaks. Multi-index runs become
      ''' "start~end", counted as end minus start plus 1 when not Shared. Single indexes are
      ''' gathered into one '/' list counted as their number times Dimension. For 1, 2, 3, 7, 9 this
      ''' gives "1/2/3~7~9", so the pairs are ("1~3", 3) and ("7/9", 2 times Dimension).
      ''' </summary>
      Private Function GetMultipleSelectionValue(item As ConfigurationProperty) As List(Of String())
         Dim retValue As List(Of String()) = New List(Of String())
         Const separator1 As Char = "/"c
         Const separator2 As Char = "~"c

         Dim values() As String = New String(GetMaxValue(item.Indexes)) {}
         Dim separator As String = String.Empty

         For Each indexValue As Integer In item.Indexes.Values
            values(indexValue) = indexValue.ToString
         Next
         Dim tempValue As String = String.Join(separator1.ToString, values).Trim(separator1)
         While tempValue.Contains("" & separator1 & separator1 & separator1)
            tempValue = tempValue.Replace("" & separator1 & separator1 & separator1, "" & separator1 & separator1)
         End While
         Dim temp2 As String = tempValue.Replace("" & separator1 & separator1, separator2)
         values = temp2.Split(separator2)
         Dim counter As Integer = 0
         tempValue = String.Empty
         For Each value As String In values
            If value.Contains(separator1) Then
               Dim startIndex As Integer = CInt(value.Substring(0, value.IndexOf(separator1)))
               Dim endIndex As Integer = CInt(value.Substring(value.LastIndexOf(separator1) + 1))
               retValue.Add(New String() {String.Format("{0}{1}{2}", startIndex.ToString, separator2, endIndex.ToString), IIf(item.Shared, 1, endIndex - startIndex + 1)})
            Else
               tempValue &= separator & value
               separator = separator1
               counter += 1
            End If
         Next

         If String.IsNullOrEmpty(tempValue) = False Then
            retValue.Add(New String() {tempValue, (counter * item.Dimension).ToString})
         End If

         Return retValue
      End Function

      ''' <summary>
      ''' Largest value in the map, or Integer.MinValue for an empty one, so callers need at least
      ''' one index to size their arrays.
      ''' </summary>
      Private Function GetMaxValue(items As Dictionary(Of Integer, Integer)) As Integer
         Dim retValue As Integer = Integer.MinValue
         For Each item As Integer In items.Values
            retValue = Math.Max(item, retValue)
         Next
         Return retValue
      End Function

      ''' <summary>
      ''' Sorting comes before offsets because the offset pass walks the typed lists in their sorted
      ''' order.
      ''' </summary>
      Private Sub InitializeConfigurationProperties()
         SetConfigurationPropertiesSortValueAndSort()
         If Me.Sorted = True Then SetConfigurationPropertiesOffset()
      End Sub


#End Region

#Region "File types Configuration properties Web Page"
      ''' <summary>
      ''' A value section appears only when its typed lists hold something; otherwise it yields an
      ''' empty string and leaves the stored buffer untouched. Every other FileType value produces
      ''' the template section. Each section starts on a new line.
      ''' </summary>
      Private Function GetFileTypeDefinition(index As FileType) As String
         Dim retValue As String = String.Empty
         Select Case index
            Case FileType.NetworkVariableConfigurationProperty
               If FileExists(ConfigurationPropertyType.VariableNci) Then
                  m_NvValues = GetDefaultValueDefinition(ConfigurationPropertyType.VariableNci)
                  retValue = Environment.NewLine & "NVVAL" & Tools.ConvertByteToHexString(m_NvValues, NumberBytesByLine)
               End If
            Case FileType.ReadOnlyConfigurationProperty
               If FileExists(ConfigurationPropertyType.VariableReadOnly, ConfigurationPropertyType.ObjectReadOnly, ConfigurationPropertyType.DeviceReadOnly) Then
                  m_ReadOnlyValues = GetDefaultValueDefinition(ConfigurationPropertyType.VariableReadOnly, ConfigurationPropertyType.ObjectReadOnly, ConfigurationPropertyType.DeviceReadOnly)
                  retValue = Environment.NewLine & "FILE readOnly 2 1" & Tools.ConvertByteToHexString(m_ReadOnlyValues, NumberBytesByLine)
               End If
            Case FileType.ReadWriteConfigurationProperty
               If FileExists(ConfigurationPropertyType.Variable, ConfigurationPropertyType.Object, ConfigurationPropertyType.Device) Then
                  m_WriteableValues = GetDefaultValueDefinition(ConfigurationPropertyType.Variable, ConfigurationPropertyType.Object, ConfigurationPropertyType.Device)
                  retValue = Environment.NewLine & "FILE value 1 1" & Tools.ConvertByteToHexString(m_WriteableValues, NumberBytesByLine)
               End If
            Case Else
               retValue = Environment.NewLine & "FILE template 0 2" & Environment.NewLine & GetCpTemplatesDefinition()
         End Select

         Return retValue
      End Function

      ''' <summary>
      ''' True as soon as one listed type has properties.
      ''' </summary>
      Private Function FileExists(ParamArray values() As ConfigurationPropertyType) As Boolean
         For Each item As ConfigurationPropertyType In values
            If Me.ConfigurationProperties(item).Count > 0 Then Return True
         Next
         Return False
      End Function

      ''' <summary>
      ''' Checks only the types given in exceptions; value is not read.
      ''' </summary>
      Private Function FileExists(value As FileType, ParamArray exceptions() As ConfigurationPropertyType) As Boolean
         For Each itemtype As ConfigurationPropertyType In [Enum].GetValues(GetType(ConfigurationPropertyType))
            If Contains(itemtype, exceptions) = False Then Continue For

            If Me.ConfigurationProperties(itemtype).Count > 0 Then Return True
         Next
         Return False
      End Function

      ''' <summary>
      ''' Linear membership test on the array.
      ''' </summary>
      Private Function Contains(index As ConfigurationPropertyType, ParamArray exceptions() As ConfigurationPropertyType) As Boolean
         For Each item As ConfigurationPropertyType In exceptions
            If item = index Then Return True
         Next
         Return False
      End Function

      ''' <summary>
      ''' Sorted data gets offsets recomputed in SortValue order; unsorted data is laid out by
      ''' property Index.
      ''' </summary>
      Private Function GetDefaultValueDefinition(ParamArray values As ConfigurationPropertyType()) As Byte()
         If Me.Sorted = True Then
            Return GetDefaultValueDefinitionWithSort(values)
         Else
            Return GetDefaultValueDefinitionWithoutSort(values)
         End If
      End Function

      ''' <summary>
      ''' GetLength runs first. It sizes the buffer and assigns offsets, so each WriteDefaultValues
      ''' call sees current offsets.
      ''' </summary>
      Private Function GetDefaultValueDefinitionWithSort(ParamArray values As ConfigurationPropertyType()) As Byte()
         Dim cpLength As Integer = GetLength(values)
         Dim retValues(cpLength - 1) As Byte

         For Each itemType As ConfigurationPropertyType In values
            For Each item As ConfigurationProperty In Me.ConfigurationProperties(itemType)
               item.WriteDefaultValues(retValues)
            Next
         Next
         Return retValues
      End Function

      ''' <summary>
      ''' Orders entries by Index (the smallest member Index for Multiple aggregates, the first
      ''' member for other aggregates) and sums their sizes; offsets are not recomputed here.
      ''' SortedDictionary.Add throws when two entries share an index.
      ''' </summary>
      Private Function GetDefaultValueDefinitionWithoutSort(ParamArray values As ConfigurationPropertyType()) As Byte()
         Dim buffer As New SortedDictionary(Of Integer, ConfigurationProperty)
         Dim cpLength As Integer = 0
         For Each itemType As ConfigurationPropertyType In values
            For Each item As ConfigurationProperty In Me.ConfigurationProperties(itemType)
               If item.Multiple Then
                  cpLength += item.Length * item.Dimension * item.ConfigurationProperties.Count
                  buffer.Add(GetMinimumIndex(item.ConfigurationProperties), item)
               ElseIf item.ConfigurationProperties.Count > 0 Then
                  Dim subitem As ConfigurationProperty = item.ConfigurationProperties(0)
                  cpLength += subitem.Length * subitem.Dimension
                  buffer.Add(subitem.Index, subitem)
               Else
                  cpLength += item.Length * item.Dimension
                  buffer.Add(item.Index, item)
               End If
            Next
         Next
         Dim retValues(cpLength - 1) As Byte

         For Each item As ConfigurationProperty In buffer.Values
            item.WriteDefaultValues(retValues)
         Next
         Return retValues
      End Function

      ''' <summary>
      ''' Returns the byte total of the given types and assigns offsets in SortValue order. A
      ''' Multiple aggregate takes the start offset and each member follows the previous one; other
      ''' properties share one offset with their first member. For A of length 2, then Multiple B
      ''' with three members of length 1 and dimension 2: A is at 0, B and its first member at 2,
      ''' the other members at 4 and 6, and the total is 8.
      ''' </summary>
      Private Function GetLength(ParamArray values As ConfigurationPropertyType()) As Integer
         Dim retValue As Integer = 0
         Dim offset As Integer = 0
         Dim comparison As New ComparisonIndexedString(Of ConfigurationProperty)("SortValue")
         Dim items As New List(Of ConfigurationProperty)
         For Each itemType As ConfigurationPropertyType In values
            For Each item As ConfigurationProperty In Me.ConfigurationProperties(itemType)
               items.Add(item)
            Next
         Next
         items.Sort(comparison)
         For Each item As ConfigurationProperty In items
            If item.Multiple = True Then
               retValue += item.Length * item.Dimension * item.ConfigurationProperties.Count
               item.Offset = offset
               For Each subitem As ConfigurationProperty In item.ConfigurationProperties
                  subitem.Offset = offset
                  offset += (subitem.Length * subitem.Dimension)
               Next
            Else
               retValue += item.Length * item.Dimension
               item.Offset = offset
               If item.ConfigurationProperties.Count > 0 Then item.ConfigurationProperties(0).Offset = offset
               offset += (item.Length * item.Dimension)
            End If
         Next
         Return retValue
      End Function

      ''' <summary>
      ''' Empties every builder collection; the XifManager, its XifFile and the stored byte buffers
      ''' are not touched.
      ''' </summary>
      Public Sub Clear()
         If Me.m_NetworkVariables IsNot Nothing Then
            For Each tempValue As Integer In [Enum].GetValues(GetType(NetworkVariableType))
               Me.m_NetworkVariables(tempValue).Clear()
            Next
         End If

         If Me.m_ConfigurationProperties IsNot Nothing Then
            For Each tempValue As Integer In [Enum].GetValues(GetType(ConfigurationPropertyType))
               Me.m_ConfigurationProperties(tempValue).Clear()
            Next
         End If
         m_LonMarkObjects.Clear()
         Me.m_SharedConfigurationProperties.Clear()
         Me.m_GroupedConfigurationProperties.Clear()
         Me.m_AllFileConfigurationProperties.Clear()
      End Sub

#End Region

      ''' <summary>
      ''' Finds the property at the given memory offset among the NCI, read-only or read-write lists
      ''' and throws if none matches. It logs the change when dic is given, then writes the same
      ''' bytes to the property and to each of its members.
      ''' </summary>
      Public Sub SetConfigurationPropertyBinaryValue(cp As Lon.ConfigurationProperty, value As Byte(), dic As SortedDictionary(Of Integer, String))
         Dim xifCp As ConfigurationProperty = GetXifConfiguration(cp)
         If xifCp Is Nothing Then
            Throw New Exception(String.Format("The configuration property was not found: offset '{0}' ({1})", cp.MemoryOffset, If(cp.IsNci, "NCI", If(cp.ReadOnly = True, "ReadOnly", "ReadAndWrite"))))
         Else
            ' Logging runs before SetRawValues so it still compares against the old defaults.
            If dic IsNot Nothing Then TrackingChanges(xifCp, value, dic)
            xifCp.SetRawValues(value, True)
            If xifCp.ConfigurationProperties.Count > 0 Then
               For Each subCp As ConfigurationProperty In xifCp.ConfigurationProperties
                  subCp.SetRawValues(value, True)
               Next
            End If
         End If
      End Sub

#Region "Format changed"
      ''' <summary>
      ''' Ignores display names equal to the variable name and writes a console line when the
      ''' variable is not found; dic must be non-null when the variable is found.
      ''' </summary>
      Public Sub SetNetworkVariableDisplayName(lmoName As String, nvName As String, displayName As String, formatInfo As TypeFormatInfo, ByVal dic As SortedDictionary(Of Integer, String))
         If nvName.Equals(displayName) = True Then Return
         Dim xifNetworkVariable As NetworkVariable = GetXifNetworkVariable(lmoName, nvName)
         If xifNetworkVariable Is Nothing Then
            Console.WriteLine(nvName & " Not found")
         Else
            ' Keys start at 100000 plus the entry count, so display-name entries sort after any
            ' offset-keyed entries from TrackingChanges that are below 100000.
            dic.Add(dic.Count + 100000, String.Format("DisplayName: nv {0} new {1} - old : {2}", nvName, displayName, xifNetworkVariable.Name))
            xifNetworkVariable.DisplayName = displayName
            ' Only a changed format triggers an update, and only the first SCPTnvType property is
            ' rewritten.
            If xifNetworkVariable.FormatName.Equals(formatInfo.FormatName) = False Then
               xifNetworkVariable.Format = formatInfo
               For Each cp As ConfigurationProperty In xifNetworkVariable.ConfigurationProperties
                  If cp.FormatName.Equals("SCPTnvType") = True Then
                     SetnvTypeValue(cp, formatInfo, dic)
                     Exit Sub
                  End If
               Next
            End If
         End If
      End Sub
      ''' <summary>
      ''' Changes the format of a network variable (and its SCPTnvType property), as SetNetworkVariableDisplayName does.
      ''' </summary>
      Public Sub SetNetworkVariableFormat(lmoName As String, nvName As String, formatInfo As TypeFormatInfo, ByVal dic As SortedDictionary(Of Integer, String))
         Dim xifNetworkVariable As NetworkVariable = GetXifNetworkVariable(lmoName, nvName)
         If xifNetworkVariable Is Nothing Then
            Console.WriteLine(nvName & " Not found")
         ElseIf xifNetworkVariable.FormatName.Equals(formatInfo.FormatName) = False Then
            xifNetworkVariable.Format = formatInfo
            For Each cp As ConfigurationProperty In xifNetworkVariable.ConfigurationProperties
               If cp.FormatName.Equals("SCPTnvType") = True Then
                  SetnvTypeValue(cp, formatInfo, dic)
                  Exit Sub
               End If
            Next
         End If
      End Sub
      ''' <summary>
      ''' Rewrites the type fields of an SCPTnvType property from the new format. The program ID
      ''' text is split on ':' and each hex part is turned into decimal, e.g. "9F:01" gives "159"
      ''' and "1", then rejoined with DrfManager.Options.FieldSeparator. Scalar formats copy their
      ''' scaling; other formats get factors 1, 0 and 0.
      ''' </summary>
      Private Sub SetnvTypeValue(cp As ConfigurationProperty, newformat As TypeFormatInfo, dic As SortedDictionary(Of Integer, String))
         Dim strValue As String() = newformat.ProgramId.ToString(newformat.Scope, True).Split(":"c)
         For i As Integer = 0 To strValue.Length - 1
            strValue(i) = CStr(Convert.ToInt32(strValue(i), 16))
         Next
         cp.Format.TypeRootNode.GetNodeFromPath("type_program_ID").Value = Join(strValue, DrfManager.Options.FieldSeparator)

         cp.Format.TypeRootNode.Nodes("type_scope").Value = newformat.Scope
         cp.Format.TypeRootNode.Nodes("type_category").Value = newformat.TypeRootNode.NodeInfo.Type
         cp.Format.TypeRootNode.Nodes("type_index").Value = newformat.TypeRootNode.NodeInfo.TypeIndex
         If TypeOf newformat.TypeRootNode Is ScalarTreeNode Then
            Dim info As ScaleInfo = CType(newformat.TypeRootNode, ScalarTreeNode).Scale
            cp.Format.TypeRootNode.Nodes("scaling_factor_a").Value = info.ScaleA
            cp.Format.TypeRootNode.Nodes("scaling_factor_b").Value = info.ScaleB
            cp.Format.TypeRootNode.Nodes("scaling_factor_c").Value = info.ScaleC
         Else
            cp.Format.TypeRootNode.Nodes("scaling_factor_a").Value = 1
            cp.Format.TypeRootNode.Nodes("scaling_factor_b").Value = 0
            cp.Format.TypeRootNode.Nodes("scaling_factor_c").Value = 0
         End If
         cp.Format.TypeRootNode.Nodes("type_length").Value = newformat.TypeRootNode.NodeInfo.Size
         ' The change is logged with the raw bytes before cp.Value is set, so the log compares
         ' against the previous defaults.
         If dic IsNot Nothing Then TrackingChanges(cp, cp.Format.TypeRootNode.RawValue, dic)
         cp.Value = cp.Format.TypeRootNode.Value
      End Sub


      ''' <summary>
      ''' Hex-encodes the new bytes and the current defaults and logs a line keyed by cp.Offset,
      ''' unless the old hex starts with the new; e.g. bytes 01 2A give "012A". A second logged
      ''' change at the same offset makes SortedDictionary.Add throw.
      ''' </summary>
      Private Sub TrackingChanges(cp As ConfigurationProperty, value As Byte(), dic As SortedDictionary(Of Integer, String))
         Dim oldValues As String = String.Empty
         Dim newValues As String = String.Empty
         Dim nvLmo_name As String = String.Empty
         ' The owner label names the owning variable or object; properties without a Parent get
         ' none.
         If cp.Parent IsNot Nothing Then
            If TypeOf cp.Parent Is NetworkVariable Then
               nvLmo_name = String.Format("Owner NetworkVariable '{0}'", CType(cp.Parent, NetworkVariable).ProgrammaticName)
            Else
               nvLmo_name = String.Format("Owner LonMarkObject '{0}'", CType(cp.Parent, LonMarkObject).ProgrammaticName)
            End If
         End If
         For offset As Integer = 0 To value.Length - 1
            newValues &= value(offset).ToString("X2")
         Next

         For offset As Integer = 0 To cp.DefaultValues.Length - 1
            oldValues &= cp.DefaultValues(offset).ToString("X2")
         Next
         If oldValues.StartsWith(newValues) = True Then Return
         dic.Add(cp.Offset, String.Format("Offset {0}{1}: new {2} - old : {3} (name '{4}' of {5})", cp.Offset, If(cp.IsReadOnly, " (ReadOnly)", ""), newValues, oldValues, cp.Name, nvLmo_name))

      End Sub

      ''' <summary>
      ''' Searches only the categories matching the NCI and read-only flags, and the first match
      ''' wins. A Multiple aggregate returns its member at that offset. Other aggregates are matched
      ''' through their first member but return themselves. Plain properties match on their own
      ''' offset.
      ''' </summary>
      Private Function GetXifConfiguration(cp As Lon.ConfigurationProperty) As ConfigurationProperty
         For Each extractType As ConfigurationPropertyType In GetConfigurationPropertyBinaryTypes(cp.ReadOnly, cp.IsNci)
            For Each item As ConfigurationProperty In Me.ConfigurationProperties(extractType)
               If item.Multiple = True Then
                  For Each subItem As ConfigurationProperty In item.ConfigurationProperties
                     If subItem.Offset = cp.MemoryOffset Then Return subItem
                  Next
               Else
                  If item.ConfigurationProperties.Count > 0 Then
                     If item.ConfigurationProperties(0).Offset <> cp.MemoryOffset Then Continue For
                     Return item
                  ElseIf item.Offset <> cp.MemoryOffset Then
                     Continue For
                  End If
                  Return item
               End If
            Next
         Next
         Return Nothing
      End Function

      ''' <summary>
      ''' Without an object name, only NCI variables are searched; otherwise, the named object's
      ''' member variables. Both comparisons ignore case and return the first match.
      ''' </summary>
      Private Function GetXifNetworkVariable(lmoName As String, name As String) As NetworkVariable
         Dim retValue As NetworkVariable
         If String.IsNullOrEmpty(lmoName) = True Then
            For Each item As NetworkVariable In Me.NetworkVariables((NetworkVariableType.Nci))
               If item.Name.Equals(name, StringComparison.InvariantCultureIgnoreCase) = True Then
                  Return item
               End If
            Next
         Else
            For Each lmo As LonMarkObject In Me.LonMarkObjects
               If lmo.Name.Equals(lmoName, StringComparison.InvariantCultureIgnoreCase) Then
                  For Each nv As NetworkVariable In lmo.NetworkVariables
                     If nv.Name.Equals(name, StringComparison.InvariantCultureIgnoreCase) Then
                        Return nv
                     End If
                  Next
               End If
            Next
         End If
         Return Nothing
      End Function

      ''' <summary>
      ''' NCI takes precedence over read-only; otherwise the result lists the device, object and
      ''' variable categories of the chosen file.
      ''' </summary>
      Private Function GetConfigurationPropertyBinaryTypes(isReadOnly As Boolean, isNci As Boolean) As ConfigurationPropertyType()

         If isNci = True Then
            Return New ConfigurationPropertyType() {ConfigurationPropertyType.VariableNci}
         ElseIf isReadOnly = True Then
            Return New ConfigurationPropertyType() {ConfigurationPropertyType.DeviceReadOnly, ConfigurationPropertyType.ObjectReadOnly, ConfigurationPropertyType.VariableReadOnly}
         Else
            Return New ConfigurationPropertyType() {ConfigurationPropertyType.Device, ConfigurationPropertyType.Object, ConfigurationPropertyType.Variable}
         End If

      End Function
#End Region
   End Class
End Namespace
