' Builds a registry of block replacement groups, keyed by lowercase group name, from XML
' definitions: an embedded common definition is always loaded first, then either a stream or the
' "ToolBox.xml" resource of a toolbox assembly is merged on top. Each group holds elements created
' from type names and its own equivalent port-name pairs, while pairs at the XML root are kept on
' the manager and apply to every type. Other managers can be merged in, which clones their
' elements rather than sharing them. Callers then prune elements a platform does not support, ask
' for replacement candidates for a selection, and get a symmetric map of equivalent port names for
' a type.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Runtime
Namespace BlockReplace
    ''' <summary>
    ''' This object manages the block replace feature
    ''' </summary>
    Public Class BlockReplaceManager
        ''' <summary>
        ''' Keyed by lowercase group name and created lazily by the BlockReplaceGroups getter, so
        ''' code here reads it through that property.
        ''' </summary>
        Private m_BlockReplaceGroups As Dictionary(Of String, BlockReplaceGroupInfo)
        Private m_Name As String
        Private m_Description As String
        Private m_FileName As String
        Private m_FileVersion As Version
        ''' <summary>
        ''' Filled from the root PortNames section of every XML loaded into this instance; Merge
        ''' copies only groups, so another manager's root pairs are not carried over.
        ''' </summary>
        Private m_EquivalentPortNamesPairs As New List(Of KeyValuePair(Of String, String))

        ''' <summary>
        ''' Gets the equivalent port names
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property EquivalentPortNamesPairs As List(Of KeyValuePair(Of String, String))
            Get
                Return m_EquivalentPortNamesPairs
            End Get
        End Property

        ''' <summary>
        ''' Gets the block replace group infos
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property BlockReplaceGroups As Dictionary(Of String, BlockReplaceGroupInfo)
            Get
                If m_BlockReplaceGroups Is Nothing Then
                    m_BlockReplaceGroups = New Dictionary(Of String, BlockReplaceGroupInfo)
                End If
                Return m_BlockReplaceGroups
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the name.
        ''' </summary>
        ''' <returns></returns>
        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the description.
        ''' </summary>
        ''' <returns></returns>
        Public Property Description As String
            Get
                Return m_Description
            End Get
            Set(value As String)
                m_Description = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the filename.
        ''' </summary>
        ''' <returns></returns>
        Public Property FileName As String
            Get
                Return m_FileName
            End Get
            Set(value As String)
                m_FileName = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the version.
        ''' </summary>
        ''' <returns></returns>
        Public Property FileVersion As Version
            Get
                Return m_FileVersion
            End Get
            Set(value As Version)
                m_FileVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Initializes a new instance of the BlockReplaceManager object
        ''' </summary>
        ''' <param name="stream"></param>
        Public Sub New(stream As Stream)
            ' Common definitions go in first, so later groups merge into them; because MergeGroup
            ' keeps an existing element with the same name, common entries win on name clashes.
            LoadCommonData()

            ' A Nothing stream leaves only the common data; Name, Description, FileName and
            ' FileVersion stay unset.
            If (stream IsNot Nothing) Then
                Using reader As StreamReader = New StreamReader(stream)
                    Dim stringFromFile = reader.ReadToEnd()
                    LoadBlockReplaceDefinitionFromXml(stringFromFile)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the BlockReplaceManager object
        ''' </summary>
        ''' <param name="filename"></param>
        Public Sub New(filename As String)
            LoadCommonData()

            ' With a Nothing or empty filename only the common data is loaded and the descriptive
            ' properties stay unset.
            If Not String.IsNullOrEmpty(filename) Then
                Dim tempAssembly = Assembly.LoadFrom(filename)

                Dim resourceNames = tempAssembly.GetManifestResourceNames()
                ' The toolbox definition is the first embedded resource whose name ends with
                ' "ToolBox.xml", compared case-insensitively.
                Dim resourceName = resourceNames.FirstOrDefault(Function(name) name.EndsWith("ToolBox.xml", StringComparison.InvariantCultureIgnoreCase))

                If String.IsNullOrEmpty(resourceName) Then
                    Throw New ArgumentException(String.Format("The file '{0}' is not a valid toolbox.", filename))
                End If

                Dim content As String
                Using streamReader = New StreamReader(tempAssembly.GetManifestResourceStream(resourceName))
                    content = streamReader.ReadToEnd()
                End Using
                LoadBlockReplaceDefinitionFromXml(content)

                ' The toolbox assembly must carry both an AssemblyTitle and an AssemblyDescription
                ' attribute; the first of each supplies Name and Description.
                Dim tempTitle = CType(tempAssembly.GetCustomAttributes(GetType(AssemblyTitleAttribute), False)(0), AssemblyTitleAttribute)
                Dim tempDescription = CType(tempAssembly.GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False)(0), AssemblyDescriptionAttribute)

                Me.FileName = filename
                Me.Name = tempTitle.Title
                Me.Description = tempDescription.Description

                Try
                    Me.FileVersion = New Version(System.Diagnostics.FileVersionInfo.GetVersionInfo(filename).FileVersion)
                Catch ex As Exception
                    Me.FileVersion = New Version(1, 0)
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Drops every element whose base instance the platform does not support; the ToArray copy
        ''' lets the list be changed while looping, and groups left empty stay in the dictionary.
        ''' </summary>
        Public Sub InitializeData(platform As Platforms.Platform)
            For Each Group In Me.BlockReplaceGroups.Values
                For Each element In Group.Elements.ToArray()
                    If Not platform.IsShapeSupported(element.BaseInstance) Then
                        Group.Elements.Remove(element)
                    End If
                Next
            Next
        End Sub

        Private Sub LoadCommonData()
            ' The resource name is the namespace of Project plus ".CommonBlockReplace.xml"; unlike
            ' the parsing below, nothing here is caught, so the resource must be present.
            Using innerStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(GetType(Project).Namespace & ".CommonBlockReplace.xml")
                Using textStream = New StreamReader(innerStream)
                    Dim text = textStream.ReadToEnd()
                    LoadBlockReplaceDefinitionFromXml(text)
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Loads BlockReplaceGroups from Xml
        ''' </summary>
        ''' <param name="xml">The string containing the xml</param>
        Private Sub LoadBlockReplaceDefinitionFromXml(xml As String)
            ' Any failure, such as malformed XML, a missing name1 or name2 attribute, or a Block
            ' type name that cannot be resolved, is logged and ends this load; pairs and groups
            ' added before the failure stay.
            Try
                Dim doc As XmlDocument = New XmlDocument()
                doc.LoadXml(xml)

                'Equivalent port names
                For Each xmlEquivalentPortName As XmlNode In doc.SelectNodes("Root/PortNames/PortName")
                    ' Root-level pairs are appended without a duplicate check, so the common file
                    ' and a toolbox can both contribute the same pair.
                    Me.EquivalentPortNamesPairs.Add(New KeyValuePair(Of String, String)(xmlEquivalentPortName.Attributes("name1").Value, xmlEquivalentPortName.Attributes("name2").Value))
                Next

                Dim xmlgroups As XmlNodeList = doc.SelectNodes("Root/BlockGroups/BlockGroup")
                For Each xmlgroup As XmlNode In xmlgroups
                    ' Passing False stores or merges the freshly parsed group and its elements as
                    ' they are, without cloning.
                    Me.MergeGroup(Me.LoadGroup(xmlgroup), False)
                Next
            Catch ex As Exception
                ErrorManager.LogError(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Loads the specified xml node into a group info object
        ''' </summary>
        ''' <param name="xmlGroup">The xml node being loaded</param>
        ''' <returns>The group info object that has been built</returns>
        Private Function LoadGroup(xmlGroup As XmlNode) As BlockReplaceGroupInfo
            ' The name is lowercased here so it matches the dictionary key that MergeGroup builds.
            Dim retGroupInfo = New BlockReplaceGroupInfo(xmlGroup.Attributes("name").Value.ToLower)

            For Each xmlEquivalentPortName As XmlNode In xmlGroup.SelectNodes("PortNames/PortName")
                retGroupInfo.EquivalentPortNamesPairs.Add(New KeyValuePair(Of String, String)(xmlEquivalentPortName.Attributes("name1").Value, xmlEquivalentPortName.Attributes("name2").Value))
            Next

            For Each xmlele As XmlNode In xmlGroup.SelectNodes("Block")
                ' Each Block's inner text must be a type name Type.GetType can resolve, with a
                ' public parameterless constructor, because the element constructor instantiates
                ' it.
                retGroupInfo.Elements.Add(New BlockReplaceElementInfo(xmlele.InnerText))
            Next

            ' Sorted case-insensitively by Name, which the element takes from the created
            ' instance.
            retGroupInfo.Elements.Sort(Function(elementA, elementB) String.Compare(elementA.Name, elementB.Name, True))

            Return retGroupInfo
        End Function

        ''' <summary>
        ''' Filters the Toolbox view :
        ''' Does not display shapes not in the Block replace Definition
        ''' </summary>
        ''' <param name="platform">The used platform</param>
        Public Sub FilterBlockTypes(platform As Braretix.Gpl.Model.Platforms.Platform)
            ' Same pruning as InitializeData: unsupported elements are removed through a ToArray
            ' copy and empty groups remain.
            For Each grp In Me.BlockReplaceGroups.Values
                For Each ele In grp.Elements.ToArray()
                    If Not platform.IsShapeSupported(ele.BaseInstance) Then
                        grp.Elements.Remove(ele)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Find all the shapes blocks having the same type of value
        ''' </summary>
        ''' <param name="values">The shape for which the blockInfo will be found</param>
        ''' <returns>The BlockInfo or nothing if not found</returns>
        Public Function FindTypeList(values As Object()) As List(Of BlockReplaceElementInfo)
            ' Example: shapes of type A only, with A in group {A, B, C}, give [B, C]; types A and
            ' B from that group give [A, B, C]; A plus a type from another group give an empty
            ' list.
            Dim retList = New List(Of BlockReplaceElementInfo)
            Dim lstTypes = New List(Of Type)
            For Each v In values
                'Adds type of shape that is not already contained
                If TypeOf v Is Shape AndAlso Not lstTypes.Contains(v.GetType()) Then
                    lstTypes.Add(v.GetType())
                End If
            Next

            If lstTypes.Count > 0 Then
                'Find the group to which belongs the first type
                Dim selectedGroup As BlockReplaceGroupInfo = Nothing
                ' Every distinct type is checked against every group; types found in no group are
                ' skipped, but a type matching a second group ends the search with an empty list.
                For Each tempType In lstTypes
                    For Each grp In Me.BlockReplaceGroups.Values
                        If grp.Elements.Exists(Function(x) x.Type Is tempType) Then
                            If selectedGroup Is Nothing Then
                                selectedGroup = grp
                            ElseIf selectedGroup IsNot grp Then
                                'Abort operation
                                Return retList
                            End If
                        End If
                    Next
                Next

                If Not selectedGroup Is Nothing Then
                    retList.AddRange(selectedGroup.Elements)
                    ' With a single distinct type, that type's own element is removed so only
                    ' alternatives remain.
                    If lstTypes.Count = 1 Then
                        retList.Remove(selectedGroup.Elements.Find(Function(e) e.Type = lstTypes(0)))
                    End If
                    Return retList
                Else
                    Return retList 'Not shape entry found in the toolbox
                End If
            End If

            Return retList
        End Function

        ''' <summary>
        ''' Merges in this instance the groups from the given manager
        ''' </summary>
        ''' <param name="manager">The manager to merge with this instance</param>
        Public Sub Merge(manager As BlockReplaceManager)
            ' Passing True makes each incoming element a clone: Clone builds a fresh instance of
            ' the element's type and copies Image and Bounds, so the source manager's elements are
            ' not shared.
            If Not manager Is Nothing Then
                For Each grp In manager.BlockReplaceGroups.Values
                    Me.MergeGroup(grp, True)
                Next
            End If
        End Sub

        Private Sub MergeGroup(group As BlockReplaceGroupInfo, createNewElement As Boolean)
            ' Groups with no elements are skipped entirely, including their port pairs.
            If Not group Is Nothing AndAlso group.Elements.Count <> 0 Then
                If BlockReplaceGroups.ContainsKey(group.Name.ToLower()) Then
                    Dim targetGroup = BlockReplaceGroups(group.Name.ToLower())
                    For Each element In group.Elements
                        ' An element whose name already exists in the target, compared
                        ' case-insensitively, is left out, so the element already present wins.
                        If Not targetGroup.Elements.Exists(Function(tmp) String.Equals(tmp.Name, element.Name, StringComparison.InvariantCultureIgnoreCase)) Then
                            targetGroup.Elements.Add(If(createNewElement, element.Clone(), element))
                        End If
                    Next

                    ' Port pairs are appended without a duplicate check; the target is then
                    ' re-sorted by name to keep the same order LoadGroup gives.
                    For Each eltTip In group.EquivalentPortNamesPairs
                        targetGroup.EquivalentPortNamesPairs.Add(eltTip)
                    Next

                    targetGroup.Elements.Sort(Function(elementA, elementB) String.Compare(elementA.Name, elementB.Name, True))
                Else
                    ' Loading from XML stores the parsed group object itself; merging from another
                    ' manager builds a separate group instead.
                    If Not createNewElement Then
                        BlockReplaceGroups(group.Name.ToLower()) = group
                    Else
                        ' Keeps the incoming name casing. Elements are cloned and port pairs are
                        ' copied into the new group.
                        Dim newGroup = New BlockReplaceGroupInfo(group.Name)
                        BlockReplaceGroups(group.Name.ToLower()) = newGroup
                        For Each element In group.Elements
                            newGroup.Elements.Add(element.Clone())
                        Next
                        For Each eltTip In group.EquivalentPortNamesPairs
                            newGroup.EquivalentPortNamesPairs.Add(eltTip)
                        Next
                    End If
                End If
            End If
        End Sub

        Public Function GetEquivalentPortNames(value As Type) As Dictionary(Of String, List(Of String))
            ' Uses the first group containing the type; when there is none, only the manager-level
            ' pairs are returned.
            Return GetEquivalentPortNames(value, GetGroup(value))
        End Function

        Public Function GetEquivalentPortNames(value As Type, group As BlockReplaceGroupInfo) As Dictionary(Of String, List(Of String))
            ' Example: pairs (In, Input) and (In, X) give In → [Input, X], Input → [In], X → [In];
            ' the map is not transitive, so Input does not list X, and a repeated pair adds
            ' repeated entries.
            Dim values = New Dictionary(Of String, List(Of String))

            For Each tempList In Me.EquivalentPortNamesPairs
                AddPair(tempList.Key, tempList.Value, values)
            Next

            If Not group Is Nothing Then
                For Each tempList In group.EquivalentPortNamesPairs
                    AddPair(tempList.Key, tempList.Value, values)
                Next
            End If

            Return values
        End Function

        ''' <summary>
        ''' Returns the first group in dictionary order that has an element of exactly this type,
        ''' compared by reference with Is.
        ''' </summary>
        Public Function GetGroup(value As Type) As BlockReplaceGroupInfo
            For Each group In Me.BlockReplaceGroups.Values
                If group.Elements.Exists(Function(x) x.Type Is value) Then
                    Return group
                End If
            Next

            Return Nothing
        End Function


        ''' <summary>
        ''' Records the pair in both directions, creating each name's list on first use, so either
        ''' name looks up the other.
        ''' </summary>
        Private Sub AddPair(name1 As String, name2 As String, values As Dictionary(Of String, List(Of String)))
            If Not values.ContainsKey(name1) Then
                values(name1) = New List(Of String)
            End If

            If Not values.ContainsKey(name2) Then
                values(name2) = New List(Of String)
            End If

            values(name1).Add(name2)
            values(name2).Add(name1)
        End Sub
    End Class
End Namespace
