' Packages a selection of drawing objects, together with the resources, resource relations,
' property bindings and enumerations they depend on, into one serializable placeholder that can be
' saved to a stream and later dropped into another drawing. BuildFromObjects copies the objects,
' gathers their dependencies from the originals, round-trips the result through serialization and
' then pairs each block of the clone with the state of its source block. Serialization writes
' relations and bindings as flat numbered string entries, and reading them back rebuilds relations
' lazily. Insertion hands the placeholder to an insert helper once the block state map exists.
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization
Imports System.Drawing
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace CodeLibrary
  ''' <summary>
  ''' Every field is marked NonSerialized because GetObjectData and SetObjectData write and read the
  ''' persisted ones by hand under fixed names; the block state maps and the streaming context are
  ''' never persisted and must be rebuilt after loading.
  ''' </summary>
  <Serializable>
  Public Class CodeSnippetPlaceHolder
    Inherits SerializableObject

#Region "Fields"

    <NonSerialized>
    Private m_Snippet As GraphicalObjectCollection
    <NonSerialized>
    Private m_Resources As ResourceCollection
    <NonSerialized>
    Private m_Enumerations As EnumerationCollection
    <NonSerialized>
    Private m_ResourceRelations As List(Of ResourceRelationship)
    <NonSerialized>
    Private m_KeepIndexes As Boolean
    ''' <summary>
    ''' Used to keep relations strings after deserialization of the resources.
    ''' </summary>
    <NonSerialized>
    Private m_RelationStrings As List(Of String)
    <NonSerialized>
    Private m_BindingStrings As List(Of String)
    <NonSerialized>
    Private m_ValidEnumerationManagerKeys As List(Of String)
    ''' <summary>
    ''' Maps each block of this placeholder's Snippet to the BlockState taken from its matching
    ''' source block; it stays Nothing until ExtractOriginalBlockStates fills it.
    ''' </summary>
    <NonSerialized>
    Private m_TargetBlockStates As Dictionary(Of Block, BlockState)
    ''' <summary>
    ''' Maps a source block to the block that plays its role in this placeholder; it is cleared and
    ''' refilled each time the state map is rebuilt.
    ''' </summary>
    <NonSerialized>
    Private m_SourceTargetBlockMapping As New Dictionary(Of Block, Block)

    ''' <summary>
    ''' Set by the deserialization constructor from the StreamingContext's Context object, and
    ''' Nothing when that object is not a DeserializationStreamingContext.
    ''' </summary>
    <NonSerialized>
    Private m_SnippetStreamingContext As DeserializationStreamingContext
    Public Property SnippetStreamingContext() As DeserializationStreamingContext
      Get
        Return m_SnippetStreamingContext
      End Get
      Set(value As DeserializationStreamingContext)
        m_SnippetStreamingContext = value
      End Set
    End Property

#End Region

#Region "Properties"

    Public Property Snippet() As GraphicalObjectCollection
      Get
        Return m_Snippet
      End Get
      Set(ByVal value As GraphicalObjectCollection)
        m_Snippet = value
      End Set
    End Property

    Public ReadOnly Property Resources() As ResourceCollection
      Get
        Return m_Resources
      End Get
    End Property
    Public ReadOnly Property ResourceRelations() As List(Of ResourceRelationship)
      Get
        ' After deserialization the relations exist only as text, because they refer to resources
        ' by their serialized form; the first read turns each string into a relation against the
        ' current m_Resources and drops any string that does not resolve.
        If m_RelationStrings IsNot Nothing Then
          'lazy creation of relationships based on stored strings
          m_ResourceRelations = New List(Of ResourceRelationship)
          For Each rels In m_RelationStrings
            Dim relation = ResourceRelationship.FromSerializedText(rels, m_Resources)
            If relation IsNot Nothing Then
              m_ResourceRelations.Add(relation)
            End If
          Next
          ' Clearing the strings makes the conversion run once, so later reads and AddResource
          ' calls work on the same list.
          m_RelationStrings = Nothing
        End If
        Return m_ResourceRelations
      End Get
    End Property
    Public ReadOnly Property BindingStrings() As List(Of String)
      Get
        Return m_BindingStrings
      End Get
    End Property

    Public ReadOnly Property Enumerations() As EnumerationCollection
      Get
        Return m_Enumerations
      End Get
    End Property

    ''' <summary>
    ''' When True, AddCodeSnippetInDrawingDocument turns off auto-incrementing of numbers whatever
    ''' the caller asks; the flag is persisted under "KeepIndexes".
    ''' </summary>
    Public Property KeepIndexes() As Boolean
      Get
        Return m_KeepIndexes
      End Get
      Set(ByVal value As Boolean)
        m_KeepIndexes = value
      End Set
    End Property

    Public ReadOnly Property TargetBlockStates As Dictionary(Of Block, BlockState)
      Get
        Return m_TargetBlockStates
      End Get
    End Property
    Public ReadOnly Property SourceTargetBlockMapping As Dictionary(Of Block, Block)
      Get
        Return m_SourceTargetBlockMapping
      End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' A new placeholder starts with empty collections and no pending relation strings, so
    ''' ResourceRelations returns the live list at once.
    ''' </summary>
    Sub New()
      m_Resources = New ResourceCollection()
      m_ResourceRelations = New List(Of ResourceRelationship)
      m_BindingStrings = New List(Of String)
      m_Enumerations = New EnumerationCollection
    End Sub
    ''' <summary>
    ''' Only the relation and binding lists are created here; Snippet, resources and enumerations
    ''' are filled in by SetObjectData, and the relation strings that replace m_ResourceRelations on
    ''' first access come from DeserializeRelations.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
      m_ResourceRelations = New List(Of ResourceRelationship)
      m_BindingStrings = New List(Of String)
      m_SnippetStreamingContext = TryCast(context.Context, DeserializationStreamingContext)
    End Sub

#End Region

#Region "Methods"

#Region "  Seriazation"

    ''' <summary>
    ''' Builds a placeholder instance from a list of graphical objects.
    ''' </summary>
    ''' <param name="objects">The objects to add to the placeholder.</param>
    ''' <param name="platform">The platform that is used to build resources
    ''' when they are retrieved from the deserialization process
    ''' of this placeholder).</param>
    ''' <returns>A placeholder filled with the clone of the specified objects.</returns>
    Public Shared Function BuildFromObjects(ByVal objects As IEnumerable(Of IGraphicalObject), ByVal platform As Platform) As CodeSnippetPlaceHolder
      'Without resources, lets create the object graph
      Dim placeholder As New CodeSnippetPlaceHolder()
      ' The copy goes into the placeholder, but resources are read from the original objects on
      ' the next line, because the originals are the ones still attached to a project and its
      ' platform.
      placeholder.Snippet = New ShapeCopyHelper().CopyGraphicalObjects(objects)
      'Extract resources from objects (collects the resource before the
      'clone is created, otherwise we would have twice more resourcesmore 
      'As the clone will create a set of resources and will re-create them on deserialization.
      placeholder.ExtractResources(objects)
      ' Serializing and deserializing gives a clone whose resources are fresh objects rebuilt from
      ' the stream rather than those shared with the source drawing.
      Dim clone = CodeLibraryStreamManager.Instance.CloneBySerialization(placeholder)

      ' The clone's state map is Nothing after deserialization and the placeholder's was never
      ' built, so this takes the per-index branch and records each of the clone's blocks against
      ' the placeholder block at the same position, with the full set of state options.
      clone.ExtractOriginalBlockStates(placeholder, True)

      ' The rebuilt resources and relations still need a project context before they can be used
      ' on the target platform.
      clone.SetupResources(platform)
      Return clone
    End Function

    Public Shared Function FromFile(ByVal fileName As String) As CodeSnippetPlaceHolder
      Dim placeHolder As CodeSnippetPlaceHolder
      ' FileMode.Open throws if the file does not exist; the stream is closed even when reading
      ' fails.
      Using stream As New IO.FileStream(fileName, IO.FileMode.Open)
        placeHolder = FromStream(stream)
      End Using
      Return placeHolder
    End Function
    Public Shared Function FromStream(ByVal stream As IO.Stream) As CodeSnippetPlaceHolder
      Return CodeLibraryStreamManager.Instance.OpenSnippet(stream)
    End Function

    Public Sub SaveToFile(ByVal fileName As String)
      Using stream As New IO.FileStream(fileName, IO.FileMode.Create)
        SaveToStream(stream)
      End Using
    End Sub
    Public Sub SaveToStream(ByVal stream As IO.Stream)
      CodeLibraryStreamManager.Instance.SaveSnippet(Me, stream)
    End Sub

    ''' <summary>
    ''' Empty collections are written differently: resources as an explicit Nothing, enumerations
    ''' not at all, and relations and bindings as no entries, and each Deserialize method turns such
    ''' a case back into an empty collection.
    ''' </summary>
    Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
      MyBase.GetObjectData(info, context)
      info.AddValue("Snippet", m_Snippet)
      If m_Resources.Count = 0 Then
        info.AddValue("Resources", Nothing, GetType(ResourceCollection))
      Else
        info.AddValue("Resources", m_Resources)
      End If
      If m_Enumerations.Count > 0 Then
        info.AddValue("Enumerations", m_Enumerations)
      End If
      ' Reading ResourceRelations here converts any pending relation strings first. For example
      ' two relations are written as REL_COUNT = 2, REL0 and REL1, each holding GetTextToSerialize
      ' of that relation.
      If ResourceRelations.Count > 0 Then
        info.AddValue("REL_COUNT", ResourceRelations.Count)
        For i As Integer = 0 To ResourceRelations.Count - 1
          info.AddValue("REL" & i, ResourceRelations.Item(i).GetTextToSerialize)
        Next
      End If
      ' Bindings are already strings and follow the same numbering, for example BindingCount = 3
      ' with Binding0 to Binding2.
      If BindingStrings.Count > 0 Then
        info.AddValue("BindingCount", BindingStrings.Count)
        For i As Integer = 0 To BindingStrings.Count - 1
          info.AddValue("Binding" & i, BindingStrings.Item(i))
        Next
      End If
      info.AddValue("KeepIndexes", m_KeepIndexes)
    End Sub
    ''' <summary>
    ''' Resources must be read before relations are used, because the lazy relation conversion
    ''' resolves its strings against m_Resources.
    ''' </summary>
    Protected Overrides Sub SetObjectData(info As SerializationInfo)
      MyBase.SetObjectData(info)
      m_Snippet = CType(info.GetValue("Snippet", GetType(GraphicalObjectCollection)), GraphicalObjectCollection)
      SerializationTools.TryGetElementInSerializationInfo(info, "KeepIndexes", m_KeepIndexes)
      DeserializeResources(info)
      DeserializeRelations(info)
      DeserializeBindings(info)
      DeserializeEnumerations(info)
    End Sub

    ''' <summary>
    ''' A missing entry, a failing read or a stored Nothing all end with an empty
    ''' ResourceCollection, so later code never meets a null collection.
    ''' </summary>
    Private Sub DeserializeResources(info As SerializationInfo)
      Try
        If SerializationTools.SerializationInfoContainsElementName(info, "Resources") Then
          m_Resources = CType(info.GetValue("Resources", GetType(ResourceCollection)), ResourceCollection)
        End If
      Catch ex As Exception
        'ignore
      End Try
      If m_Resources Is Nothing Then
        m_Resources = New ResourceCollection
      End If
    End Sub
    ''' <summary>
    ''' A new list is always created, even with no REL_COUNT entry, so the first ResourceRelations
    ''' read always replaces the list built by the constructor.
    ''' </summary>
    Private Sub DeserializeRelations(info As SerializationInfo)
      'manage relationships directly
      m_RelationStrings = New List(Of String)
      Dim count As Integer
      If SerializationTools.TryGetElementInSerializationInfo(info, "REL_COUNT", count) Then
        For i As Integer = 0 To count - 1
          m_RelationStrings.Add(info.GetString("REL" & i))
        Next
      End If

    End Sub
    ''' <summary>
    ''' The list was created by the deserialization constructor, so Clear only makes sure no entries
    ''' are left over before the numbered Binding entries are read.
    ''' </summary>
    Private Sub DeserializeBindings(ByVal info As SerializationInfo)
      BindingStrings.Clear()
      Dim count As Integer
      If SerializationTools.TryGetElementInSerializationInfo(info, "BindingCount", count) Then
        For i As Integer = 0 To count - 1
          BindingStrings.Add(info.GetString("Binding" & i))
        Next
      End If
    End Sub
    ''' <summary>
    ''' The "CustomEnumerations" name is tried first, then "Enumerations"; if neither exists or
    ''' reading throws, an empty collection is used.
    ''' </summary>
    Private Sub DeserializeEnumerations(ByVal info As SerializationInfo)
      Try
        If SerializationTools.SerializationInfoContainsElementName(info, "CustomEnumerations") Then
          m_Enumerations = CType(info.GetValue("CustomEnumerations", GetType(EnumerationCollection)), EnumerationCollection)
        ElseIf SerializationTools.SerializationInfoContainsElementName(info, "Enumerations") Then
          m_Enumerations = CType(info.GetValue("Enumerations", GetType(EnumerationCollection)), EnumerationCollection)
        End If
      Catch ex As Exception
        'ignore
      End Try
      If m_Enumerations Is Nothing Then
        m_Enumerations = New EnumerationCollection
      End If
    End Sub

#End Region

#Region "   Serialization tools"

    ''' <summary>
    ''' The resources and relations are registered in a TemporaryProject so its resource manager can
    ''' run its end-of-deserialization step and the platform can be applied; the project is disposed
    ''' when the Using block ends.
    ''' </summary>
    Private Sub SetupResources(platform As Platform)
      Using proj As Project = New TemporaryProject()
        For Each resource As ResourceUsageInfo In Resources
          proj.ResourceManager.AddResourceInfo(resource)
        Next
        For Each resRel As ResourceRelationship In ResourceRelations
          proj.ResourceManager.AddRelation(resRel.FromResource,
                                           resRel.ToResource,
                                           resRel.Type)
        Next
        ' This is called only after every resource and every relation has been added, so the
        ' manager sees the complete set.
        proj.ResourceManager.NotifyDeserializationProcessCompleted()
        proj.SetDevicePlatform(platform)
      End Using
    End Sub

    ''' <summary>
    ''' Starts a fresh extraction: both collections are emptied and the enumeration manager key
    ''' cache is reset so it is rebuilt from the first block that has a project. Objects that are
    ''' not blocks add nothing.
    ''' </summary>
    Private Sub ExtractResources(ByVal objects As IEnumerable(Of IGraphicalObject))
      m_Resources.Clear()
      m_Enumerations.Clear()
      m_ValidEnumerationManagerKeys = Nothing
      For Each obj As IGraphicalObject In objects
        If TypeOf obj Is Block Then
          ExtractResourcesFromBlock(CType(obj, Block))
        End If
      Next
    End Sub
    ''' <summary>
    ''' Walks a block and, when it is a user-customizable composite block, each nested block at any
    ''' depth, collecting resources from LimitedResourceProperty values and the enumerations the
    ''' blocks use.
    ''' </summary>
    Private Sub ExtractResourcesFromBlock(ByVal block As Block)
      'Extract resources from properties of the block
      For Each prop As ShapeProperty In block.Properties
        If TypeOf prop Is LimitedResourceProperty Then
          ExtractResourceFromProperty(CType(prop, LimitedResourceProperty))
        End If
      Next

      ExtractEnumerations(block)

      'Extract resources from nested blocks, if the block is a GCB
      Dim gcbb As CompositeBlock = TryCast(block, CompositeBlock)
      If gcbb IsNot Nothing AndAlso gcbb.UserCustomizable Then
        For Each sh As Shape In gcbb.Shapes
          If TypeOf sh Is Block Then
            ExtractResourcesFromBlock(CType(sh, Block))
          End If
        Next
      End If
    End Sub
    ''' <summary>
    ''' A property with no resource adds nothing. A resource whose owner has no project or no
    ''' platform is always taken, while one the platform marks with the Internal flag is skipped.
    ''' </summary>
    Private Sub ExtractResourceFromProperty(ByVal prop As LimitedResourceProperty)
      'Extract resources from properties if necessary!
      Dim resource = prop.Resource
      If resource IsNot Nothing Then
        Dim extractResource As Boolean = True
        If prop.Owner.Project IsNot Nothing AndAlso prop.Owner.Project.DevicePlatform IsNot Nothing Then
          Dim mode As ResourceMode = prop.Owner.Project.DevicePlatform.GetResourceMode(prop.ResourceType)
          ' The mode is a flag set, so the bitwise test also matches modes that combine Internal
          ' with other flags.
          If (mode And ResourceMode.Internal) = ResourceMode.Internal Then
            'this resource is Internal -> do not add it to place holder
            extractResource = False
          End If
        End If
        If extractResource = True Then
          AddResource(resource, True)
        End If
      End If

    End Sub
    ''' <summary>
    ''' The Contains check makes repeated calls harmless. Relations where the resource is the source
    ''' are followed one level only: a target's own relations are not walked, but the target's
    ''' bindings are recorded.
    ''' </summary>
    Public Sub AddResource(ByVal resource As ResourceUsageInfo, ByVal addRelations As Boolean)
      'Add the resource to the list!
      If Not m_Resources.Contains(resource) Then
        m_Resources.Add(resource)
        For Each relFromResource In resource.GetRelationsAsSource
          Dim mode As ResourceMode = resource.DevicePlatform.GetResourceMode(relFromResource.ToResource.GetType())
          ' Targets whose mode includes Internal are left out, and so is the relation to them.
          If (mode And ResourceMode.Internal) <> ResourceMode.Internal Then
            If Not m_Resources.Contains(relFromResource.ToResource) Then
              m_Resources.Add(relFromResource.ToResource)
              AddResourceBindings(relFromResource.ToResource)
            End If
            ResourceRelations.Add(relFromResource)
          End If
        Next
        AddResourceBindings(resource)
      End If
    End Sub
    ''' <summary>
    ''' Only resources that are IObjectPropertyContainer carry bindings. Each incoming binding is
    ''' written with its source as a local query and its target as an absolute name.
    ''' </summary>
    Public Sub AddResourceBindings(ByVal resource As ResourceUsageInfo)
      'add the property bindings of the resource
      Dim bsf As BindingStringFormatter
      If TypeOf resource Is IObjectPropertyContainer Then
        bsf = New BindingStringFormatter
        bsf.SourceQueryBuildingOptions = New QueryBuildingOptions With
          {
          .RepresentationMode = QueryRepresentation.LocalQuery
          }
        bsf.TargetQueryBuildingOptions = New QueryBuildingOptions With
          {
          .RepresentationMode = QueryRepresentation.AbsoluteName
          }
        Dim bindings = ObjectPropertyBindingHelper.GetContainerIncommingBindings(CType(resource, IObjectPropertyContainer), True)

        ' A resource attached to a project may also have a view model whose incoming bindings are
        ' collected too; the False argument is passed to the view model lookup as given.
        If resource.Project IsNot Nothing Then
          Dim vm As ComponentViewModel = resource.Project.ViewModelManager.GetViewModelObject(resource, False)
          If vm IsNot Nothing Then
            Dim vmBidings = ObjectPropertyBindingHelper.GetContainerIncommingBindings(CType(vm, IObjectPropertyContainer), True)
            bindings.AddRange(vmBidings)
          End If
        End If

        For Each binding In bindings.OfType(Of IStringFormattable)()
          Dim bindingString = binding.GetFormattedString(bsf)
          ' Bindings are kept as formatted strings and compared as strings, so two bindings that
          ' format the same way are stored once.
          If Not BindingStrings.Contains(bindingString) Then
            BindingStrings.Add(bindingString)
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' True as soon as one stored resource is a ConfigurableResource; an empty collection gives
    ''' False.
    ''' </summary>
    Public Function ContainsConfiguration() As Boolean
      For Each resource In Resources
        If TypeOf resource Is ConfigurableResource Then
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Blocks without a project add no enumerations. Only enumerations whose manager key, compared
    ''' lower-cased, belongs to a manager that is not read-only are kept; if the platform was
    ''' Nothing the key list stays Nothing and every enumeration is accepted.
    ''' </summary>
    Private Sub ExtractEnumerations(ByVal fromBlock As Block)
      If fromBlock.Project IsNot Nothing Then
        'to be understood the following code, the enumerations that are 
        'used by the copied block have to be copied and stored inside the placeholder
        'and also inside other blocks that uses them.
        If m_ValidEnumerationManagerKeys Is Nothing Then
          ' The key list is built once per extraction from the first block whose project has a
          ' platform; until then each block tries again.
          If fromBlock.Project.DevicePlatform IsNot Nothing Then
            m_ValidEnumerationManagerKeys = New List(Of String)
            For Each enumManager As IEnumerationManager In fromBlock.Project.DevicePlatform.GetEnumerationManagers(fromBlock.Project)
              If Not enumManager.IsReadOnly Then
                m_ValidEnumerationManagerKeys.Add(enumManager.ManagerKey.ToLower)
              End If
            Next
          End If
        End If
        'First: Enumeration on output ports.
        For Each outputPort As IOutputPort In fromBlock.OutputPorts
          ' Enumerations come from two places, the formats of the block's output ports and the
          ' block's own list when it implements IEnumerationsUser; both are deduplicated by Key
          ' and stored as clones.
          If TypeOf outputPort.Format Is EnumFormat Then
            'output ports that are from a shared enumeration manager should be copied as they
            'are part of their public interface
            If m_ValidEnumerationManagerKeys Is Nothing OrElse
             m_ValidEnumerationManagerKeys.Contains(CType(outputPort.Format, EnumFormat).ManagerKey.ToLower) Then
              Dim enum1 = CType(outputPort.Format, EnumFormat).GetEnumeration(fromBlock.Project)
              If enum1 IsNot Nothing AndAlso Not m_Enumerations.Contains(enum1.Key) Then
                'clone this enumeration and add it to placeholder (here we don't care about resolving resource uid
                'as we won't use these enums, but just keep them for serialization purpose)
                m_Enumerations.Add(enum1.Clone())
              End If
            End If
          End If
        Next
        'Second: extract enumerations used directly by the block.
        If TypeOf fromBlock Is IEnumerationsUser Then
          Dim enumList = CType(fromBlock, IEnumerationsUser).GetUsedEnumerations()
          For Each enum1 In enumList
            If m_ValidEnumerationManagerKeys Is Nothing OrElse
             m_ValidEnumerationManagerKeys.Contains(enum1.ManagerKey.ToLower) Then
              ' The null test comes after the manager key has already been read from enum1, so it
              ' only guards the Contains and Clone calls.
              If enum1 IsNot Nothing AndAlso Not m_Enumerations.Contains(enum1.Key) Then
                'clone this enumeration and add it to placeholder (here we don't care about resolving resource uid
                'as we won't use these enums, but just keep them for serialization purpose)
                m_Enumerations.Add(enum1.Clone())
              End If
            End If
          Next
        End If
      End If
    End Sub

#End Region

    ''' <summary>
    ''' The shorter overloads chain into the full one, passing Nothing for compositeCommand and
    ''' False for usePreconfiguredResources and preferPreconfiguredResources.
    ''' </summary>
    Public Sub AddCodeSnippetInDrawingDocument(ByVal snippetName As String, ByVal drawingDocument As IDrawingDocument, ByVal location As Point, ByVal autoIncrementNumbers As Boolean, ByVal overrideConfiguration As Boolean, ByVal isLocalProject As Boolean)
      AddCodeSnippetInDrawingDocument(snippetName, drawingDocument, location, autoIncrementNumbers, overrideConfiguration, isLocalProject, Nothing)
    End Sub
    Public Sub AddCodeSnippetInDrawingDocument(ByVal snippetName As String, ByVal drawingDocument As IDrawingDocument, ByVal location As Point, ByVal autoIncrementNumbers As Boolean, ByVal overrideConfiguration As Boolean, ByVal isLocalProject As Boolean, ByVal compositeCommand As CompositeCommand)
      AddCodeSnippetInDrawingDocument(snippetName, drawingDocument, location, autoIncrementNumbers, overrideConfiguration, isLocalProject, compositeCommand, False)
    End Sub
    Public Sub AddCodeSnippetInDrawingDocument(ByVal snippetName As String, ByVal drawingDocument As IDrawingDocument, ByVal location As Point, ByVal autoIncrementNumbers As Boolean, ByVal overrideConfiguration As Boolean, ByVal isLocalProject As Boolean, ByVal compositeCommand As CompositeCommand, usePreconfiguredResources As Boolean)
      AddCodeSnippetInDrawingDocument(snippetName, drawingDocument, location, autoIncrementNumbers, overrideConfiguration, isLocalProject, compositeCommand, usePreconfiguredResources, False)
    End Sub

    Public Sub AddCodeSnippetInDrawingDocument(ByVal snippetName As String, ByVal drawingDocument As IDrawingDocument, ByVal location As Point, ByVal autoIncrementNumbers As Boolean, ByVal overrideConfiguration As Boolean, ByVal isLocalProject As Boolean, ByVal compositeCommand As CompositeCommand,
                                               ByVal usePreconfiguredResources As Boolean, ByVal preferPreconfiguredResources As Boolean)
      ' Builds the state map from this placeholder itself when it does not exist yet, for example
      ' after FromFile, where each block maps to itself.
      ExtractOriginalBlockStates(Me, overrideConfiguration)

      ' The platform comes from the target document's project, and auto-increment is applied only
      ' if the caller asked for it and KeepIndexes is False.
      Dim helper As New CodeSnippetPlaceHolderInsertHelper(Me, drawingDocument.Project.DevicePlatform, snippetName, autoIncrementNumbers AndAlso Not KeepIndexes, overrideConfiguration, isLocalProject, usePreconfiguredResources, preferPreconfiguredResources)
      helper.AddCodeSnippetInDrawing(drawingDocument, location, compositeCommand)
    End Sub
    ''' <summary>
    ''' Delegates to the insert helper, which offsets the snippet's objects from basePosition.
    ''' </summary>
    Public Sub ApplyLocationOffset(ByVal basePosition As Point)
      CodeSnippetPlaceHolderInsertHelper.ApplyLocationOffset(m_Snippet, basePosition)
    End Sub

    ''' <summary>
    ''' Pairs the blocks of this placeholder with block states taken from sourceSnippet by position.
    ''' Called with Me, it does nothing once a map exists, so a map already copied from another
    ''' snippet is kept.
    ''' </summary>
    Public Sub ExtractOriginalBlockStates(ByVal sourceSnippet As CodeSnippetPlaceHolder, ByVal overrideConfiguration As Boolean)
      If sourceSnippet IsNot Me OrElse m_TargetBlockStates Is Nothing Then
        ' When the source already has states, each state's block is found by its position in the
        ' source Snippet and the block at that same position here takes over the same BlockState
        ' object; both Snippet collections must list their objects in the same order.
        If sourceSnippet.TargetBlockStates IsNot Nothing Then
          m_TargetBlockStates = New Dictionary(Of Block, BlockState)
          m_SourceTargetBlockMapping.Clear()
          For Each state In sourceSnippet.TargetBlockStates
            Dim targetBlock As Block = CType(Snippet(sourceSnippet.Snippet.IndexOf(state.Key)), Block)
            m_TargetBlockStates.Add(targetBlock, state.Value)
            m_SourceTargetBlockMapping(state.Key) = targetBlock
          Next
        Else
          ' Without source states, new states are built by walking both Snippet collections in
          ' step by index. For example with [line, block A, composite C] only indexes 1 and 2
          ' produce entries, and C's nested blocks follow if C is user-customizable.
          m_TargetBlockStates = New Dictionary(Of Block, BlockState)
          m_SourceTargetBlockMapping.Clear()
          For i As Integer = 0 To sourceSnippet.Snippet.Count - 1
            If TypeOf sourceSnippet.Snippet(i) Is Block Then
              AddNestedBlocks(CType(Snippet(i), Block), CType(sourceSnippet.Snippet(i), Block), overrideConfiguration, m_SourceTargetBlockMapping)
            End If
          Next
        End If
      End If
    End Sub
    ''' <summary>
    ''' The two blocks must have matching nested structure, because nested shapes are paired by
    ''' index too. A target block already present is skipped, which also stops repeated visits.
    ''' </summary>
    Private Sub AddNestedBlocks(ByVal targetBlock As Block, ByVal sourceBlock As Block, ByVal overrideConfiguration As Boolean, ByVal mappingsFromSourceToTargetBlocks As Dictionary(Of Block, Block))
      If Not m_TargetBlockStates.ContainsKey(targetBlock) Then
        ' overrideConfiguration True keeps every part of the source state (BlockStateOptions.All);
        ' False keeps only the resource part.
        m_TargetBlockStates.Add(targetBlock, New BlockState(sourceBlock, If(overrideConfiguration, BlockStateOptions.All, BlockStateOptions.Resource)))
        m_SourceTargetBlockMapping(sourceBlock) = targetBlock
        Dim gcb As CompositeBlock = TryCast(sourceBlock, CompositeBlock)
        If gcb IsNot Nothing AndAlso gcb.UserCustomizable Then
          'This block is a custumizable GCB: add all nested blocks (gather rsources and base state for each nested blocks).
          For i As Integer = 0 To CType(sourceBlock, CompositeBlock).Shapes.Count - 1
            If TypeOf gcb.Shapes(i) Is Block Then
              AddNestedBlocks(CType(CType(targetBlock, CompositeBlock).Shapes(i), Block), CType(gcb.Shapes(i), Block), overrideConfiguration, mappingsFromSourceToTargetBlocks)
            End If
          Next
        End If
      End If

    End Sub

    ''' <summary>
    ''' Resources are checked before shapes; the first unsupported item found ends the search with
    ''' True.
    ''' </summary>
    Public Function ContainsUnsupportedObjects(ByVal targetPlatform As Platform) As Boolean

      If ContainsUnsupportedResources(m_Resources.ToList, targetPlatform) Then
        'If one resource is not available on the target platform exit sub
        Return True
      ElseIf ContainsUnsupportedShapes(m_Snippet.GetObjectsOfType(Of Shape), targetPlatform) Then
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Compares resource types only; an empty list gives False.
    ''' </summary>
    Private Function ContainsUnsupportedResources(ByVal resources As List(Of ResourceUsageInfo), ByVal targetPlatform As Platform) As Boolean
      For Each resourceInfo In resources
        If targetPlatform.IsResourceSupported(resourceInfo.GetType()) = False Then
          'If one resource is not available on the target platform exit sub
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Each shape is checked itself, and user-customizable composite blocks are then searched
    ''' recursively through their nested shapes.
    ''' </summary>
    Private Function ContainsUnsupportedShapes(ByVal shapes As List(Of Shape), ByVal targetPlatform As Platform) As Boolean
      For Each shape In shapes
        'Iterate on shapes until one is not supported on the target platform, then return true
        'else returns false.
        If targetPlatform.IsShapeSupported(shape) = False Then
          'If one shape is not supported on the target platform exit sub
          Return True
        End If
        Dim gcb As CompositeBlock = TryCast(shape, CompositeBlock)
        If gcb IsNot Nothing AndAlso
         gcb.UserCustomizable AndAlso
         ContainsUnsupportedShapes(
         gcb.GetShapesOfType(GetType(Shape)), targetPlatform) Then
          Return True
        End If
      Next
      Return False
    End Function


#End Region
  End Class
End Namespace
