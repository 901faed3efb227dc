' Inserts the objects of a code snippet into a drawing document and maps the snippet's resources
' onto resources of the target project. The constructor loads the snippet resources and relations
' into a temporary project and resource manager. It also collects the enabled limited-resource
' properties of the snippet's blocks and disables them, recording their original indexes.
' AddCodeSnippetInDrawing then adds shapes, exported ports and links while recording undo
' commands, fixes renamed tags, and matches or creates project resources together with their
' relations and bindings. After that it re-enables the properties, restores block states and adds
' enumerations. The dictionaries shared between these steps have to be filled in that order,
' because each step reads what the previous one stored.
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Configuration.Bindings
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties

Namespace CodeLibrary
    Public Class CodeSnippetPlaceHolderInsertHelper

#Region " Fields "
        Private m_PlaceHolder As CodeSnippetPlaceHolder
        ''' <summary>
        ''' Same collection object as the placeholder's Snippet, so removing a port through
        ''' m_PlaceHolder.Snippet also removes it from this list.
        ''' </summary>
        Private m_Objects As GraphicalObjectCollection
        Private m_SnippetName As String
        Private m_AutoIncrementNumbers As Boolean
        ''' <summary>
        ''' Holds the snippet resources outside the target project; its platform is used to decide
        ''' which limited-resource properties are kept at construction.
        ''' </summary>
        Private m_TemporaryProject As TemporaryProject
        Private m_TemporaryResourceManager As ResourceManager
        ''' <summary>
        ''' When set and the snippet comes from another project, snippet configurations overwrite
        ''' the matched project resources.
        ''' </summary>
        Private m_OverrideConfiguration As Boolean
        Private m_UsePreconfiguredResources As Boolean = True
        Private m_PreferPreconfiguredResources As Boolean = False
        ''' <summary>
        ''' Project resource mapped to its name and description as they were when it was matched, so
        ''' AddCodeSnippetInDrawing can write them back after copying.
        ''' </summary>
        Private m_PreconfiguredResources As New Dictionary(Of ResourceUsageInfo, Tuple(Of String, String))
        ''' <summary>
        ''' Results of custom insertions, keyed by snippet resource; read again when bindings are
        ''' rebuilt.
        ''' </summary>
        Private m_CustomProjectResourceInsertions As New Dictionary(Of ResourceUsageInfo, CustomProjectResourceInsertionResult)
        ''' <summary>
        ''' Collects every add and link command made during one insertion, so it can be undone as
        ''' one unit or rolled back on failure.
        ''' </summary>
        Private m_UndoCommand As CompositeCommand
        Private m_LimitedResourceProperties As List(Of LimitedResourceProperty)
        ''' <summary>
        ''' Resource index each property had in the snippet, captured before the property was
        ''' disabled.
        ''' </summary>
        Private m_PropertyIndexesBeforeAdd As New Dictionary(Of LimitedResourceProperty, Integer)
        ''' <summary>
        ''' For each property, the position in m_LimitedResourceProperties of an earlier property
        ''' with the same resource type and index, or -1 when it is the first one.
        ''' </summary>
        Private m_PropertyDuplicatesIndex As New Dictionary(Of LimitedResourceProperty, Integer)
        ''' <summary>
        ''' Project resource index finally given to each property; filled by InsertResource and read
        ''' by ReEnableLimitedResourceProperties and the auto-increment predicate.
        ''' </summary>
        Private m_PropertyIndexesAfterAdd As New Dictionary(Of LimitedResourceProperty, Integer)
        ''' <summary>
        ''' Snippet resource mapped to the project resource that replaces it; filled by
        ''' InsertResource and InsertRelationsIntoManager.
        ''' </summary>
        Private m_ResourcesMatch As New Dictionary(Of ResourceUsageInfo, ResourceUsageInfo)
        ''' <summary>
        ''' Links of exported ports that must be rebuilt once every snippet object is in the target
        ''' composite.
        ''' </summary>
        Private m_ExportedPortLinksToRecreate As New List(Of Link)
        Private m_IsLocalProject As Boolean = True
        ''' <summary>
        ''' Output ports with an enumeration format, grouped under a lower-case
        ''' "managerkey:enumerationkey" string.
        ''' </summary>
        Private m_EnumerationPortsMatch As New Dictionary(Of String, List(Of IOutputPort))
        Private m_ResourcesToConfigure As New List(Of ConfigurableResource)
        ''' <summary>
        ''' Outgoing tag name before insertion mapped to the name the document gave it, used to
        ''' rename matching incoming tags.
        ''' </summary>
        Private m_RegeneratedOutgoingTagNames As New Dictionary(Of String, String)
        ''' <summary>
        ''' Resources added to the project's manager while an insertion is running, as reported by
        ''' its events.
        ''' </summary>
        Private m_SnippetCreatedResources As New List(Of ResourceUsageInfo)
#End Region

#Region " Public Properties "
        Public ReadOnly Property PlaceHolder() As CodeSnippetPlaceHolder
            Get
                Return m_PlaceHolder
            End Get
        End Property

        Public ReadOnly Property AutoIncrementNumbers() As Boolean
            Get
                Return m_AutoIncrementNumbers
            End Get
        End Property

        Public ReadOnly Property IsLocalProject() As Boolean
            Get
                Return m_IsLocalProject
            End Get
        End Property

        Public ReadOnly Property AutoIncrementMode() As Global.Braretix.Gpl.Model.CodeLibrary.AutoIncrementMode
            Get
                ' Select Case True returns the first case that holds. Example: auto-increment on
                ' and preconfigured resources used but not preferred gives ToNextSlot;
                ' auto-increment on with preconfigured resources off gives ToNew. ToNextResource
                ' needs both flags, which the constructor allows only when
                ' usePreconfiguredResources is set.
                Select Case True
                    Case Not AutoIncrementNumbers
                        Return Global.Braretix.Gpl.Model.CodeLibrary.AutoIncrementMode.None
                    Case m_UsePreconfiguredResources AndAlso Not m_PreferPreconfiguredResources
                        Return Global.Braretix.Gpl.Model.CodeLibrary.AutoIncrementMode.ToNextSlot
                    Case m_UsePreconfiguredResources AndAlso m_PreferPreconfiguredResources
                        Return Global.Braretix.Gpl.Model.CodeLibrary.AutoIncrementMode.ToNextResource
                    Case Else
                        Return Global.Braretix.Gpl.Model.CodeLibrary.AutoIncrementMode.ToNew
                End Select
            End Get
        End Property

#End Region

#Region " Constructor "
        ''' <summary>
        ''' Builds the helper in a fixed order: the temporary project needs its platform before
        ''' limited-resource properties are read, because unsupported resource types are filtered
        ''' against that platform.
        ''' </summary>
        Public Sub New(ByVal placeHolder As CodeSnippetPlaceHolder, ByVal platform As Platforms.Platform, ByVal snippetName As String,
                       ByVal autoIncrementNumbers As Boolean, ByVal overrideConfiguration As Boolean, ByVal isLocalProject As Boolean, ByVal usePreconfiguredResources As Boolean, ByVal preferPreconfiguredResources As Boolean)
            Me.m_PlaceHolder = placeHolder
            Me.m_Objects = placeHolder.Snippet
            Me.m_SnippetName = snippetName
            Me.m_AutoIncrementNumbers = autoIncrementNumbers
            Me.m_OverrideConfiguration = overrideConfiguration
            Me.m_IsLocalProject = isLocalProject
            Me.m_UsePreconfiguredResources = usePreconfiguredResources
            ' Preferring preconfigured resources only makes sense when they are used, so the
            ' preference is forced off otherwise.
            Me.m_PreferPreconfiguredResources = If(Not usePreconfiguredResources, False, preferPreconfiguredResources)
            Me.m_TemporaryProject = New TemporaryProject()
            Me.m_TemporaryResourceManager = New ResourceManager(Me.m_TemporaryProject)
            Me.m_TemporaryProject.SetDevicePlatform(platform, False)

            ' Disables each kept property and remembers its index; the snippet blocks stay without
            ' active resources until AddLimitedResourceProperties runs.
            ReadLimitedResourcesProperties()

            ' Loads the placeholder resources into the temporary manager so snippet resources can
            ' be looked up while inserting.
            SetupResources()
        End Sub

#End Region

#Region " Public Methods "
        '-----------------------------
        ' AddCodeSnippetInDrawing
        ' Add the code snippet to the target progaram.
        '------------------------------
        Public Sub AddCodeSnippetInDrawing(drawingDocument As IDrawingDocument, location As Point, compositeCommand As CompositeCommand)
            ' Task manager and batch update are suspended for the whole insertion and always
            ' resumed in the Finally block, even when the insertion fails.
            drawingDocument.Project.TaskManager.Pause()
            drawingDocument.BeginBatchUpdate()
            m_UndoCommand = New CompositeCommand()
            ' Point.IsEmpty is true only for (0,0), in which case the snippet keeps its stored
            ' positions.
            If Not location.IsEmpty Then
                ApplyLocationOffset(m_Objects, location)
            End If
            Try
                ClearSnippetCreatedResources()

                ' While the handlers are attached, every resource the project manager adds or
                ' removes updates m_SnippetCreatedResources, so IsSnippetCreatedResource can be
                ' asked during insertion.
                RegisterResourceManagerEventHandlers(drawingDocument.Project.ResourceManager)

                ' Objects must be in the document before tag names are resolved, and
                ' AddLimitedResourceProperties must fill the after-add indexes before
                ' ReEnableLimitedResourceProperties reads them.
                AddObjectsToDocument(drawingDocument)
                ResolveRegeneratedTagNames()
                AddLimitedResourceProperties(drawingDocument.Project)

                ReEnableLimitedResourceProperties(drawingDocument.Project)

                ' if we update the configuration of reused project resources we know how to restore their original name & description now
                If Not m_OverrideConfiguration OrElse IsLocalProject Then
                    ' Each tuple was captured before CopyResource overwrote name and description,
                    ' so only those two values revert; the copied configuration stays on the
                    ' resource.
                    For Each resourceInfo As KeyValuePair(Of ResourceUsageInfo, Tuple(Of String, String)) In m_PreconfiguredResources
                        If Not String.Equals(resourceInfo.Key.Name, resourceInfo.Value.Item1) Then
                            resourceInfo.Key.Name = resourceInfo.Value.Item1
                        End If
                        If Not String.Equals(resourceInfo.Key.Description, resourceInfo.Value.Item2) Then
                            resourceInfo.Key.Description = resourceInfo.Value.Item2
                        End If
                    Next
                End If

                ' Block states are restored only after resources and properties are in place.
                RestoreBlockStates()

                AddEnumerationsToProject(drawingDocument.Project)

                ChangeMeasurementSystemOnNewObjects(drawingDocument.Project)
                ' Each resource is pushed to the device separately, so one failure is logged and
                ' does not stop the others.
                For Each resource As ConfigurableResource In m_ResourcesToConfigure
                    Try
                        resource.ConfigureDeviceAsync(drawingDocument.Project.DevicePlatform)
                    Catch ex As Exception
                        ' if a resource cannot be pushed to the controller, do not stop the process here because the project must still be saved during the following steps
                        ErrorManager.LogError(ex)
                    End Try
                Next

                ' The recorded commands join the caller's composite only when there is something
                ' to add and a composite was given; otherwise the document registers the undo
                ' command itself, even when it is empty.
                If m_UndoCommand.Commands.Count > 0 AndAlso compositeCommand IsNot Nothing Then
                    compositeCommand.Commands.Add(m_UndoCommand)
                Else
                    drawingDocument.AddCommand(m_UndoCommand)
                End If
            Catch ex As Exception
                ' Any unexpected exception undoes what has been recorded so far and is logged
                ' instead of rethrown, so the caller sees no exception.
                m_UndoCommand.Undo()
                ErrorManager.LogError(ex)
            Finally
                UnregisterResourceManagerEventHandlers(drawingDocument.Project.ResourceManager)
                ClearSnippetCreatedResources()
                drawingDocument.Project.TaskManager.Start()
                drawingDocument.FinishBatchUpdate()
            End Try
        End Sub

        ''' <summary>
        ''' Applies only to snippets from another project: matched project resources and convertible
        ''' snippet objects take the target project's measurement system.
        ''' </summary>
        Private Sub ChangeMeasurementSystemOnNewObjects(project As Project)
            If Not m_IsLocalProject Then
                For Each resourceInfo As KeyValuePair(Of ResourceUsageInfo, ResourceUsageInfo) In m_ResourcesMatch
                    resourceInfo.Value.NotifyMeasurementSystemChanged(project.MeasurementSystem)
                Next
                For Each obj As Blocks.IMeasurementConvertible In m_Objects.GetObjectsOfType(Of Blocks.IMeasurementConvertible)()
                    obj.MeasurementSystem = project.MeasurementSystem
                Next
            End If
        End Sub

        ''' <summary>
        ''' Handles properties that are still disabled after resource insertion. The index comes
        ''' from the after-add map, or else the original snippet index when the project already has
        ''' a resource there. Example: original index 3 with no after-add entry is re-enabled at 3
        ''' if the project has resource 3, otherwise the property falls to -1 and is enabled without
        ''' a resource.
        ''' </summary>
        Private Sub ReEnableLimitedResourceProperties(project As Project)
            ' 1) Used when generating Tag Out programs.
            '  The block placeholder can keep their placeholder flag and those blocks can have limited resources associated with them.
            '  But the limited resources properties are set as disabled and should still be enabled.
            For Each propertyIndexes As KeyValuePair(Of LimitedResourceProperty, Integer) In m_PropertyIndexesBeforeAdd
                If Not propertyIndexes.Key.Enabled Then
                    Dim index As Integer
                    If Not m_PropertyIndexesAfterAdd.TryGetValue(propertyIndexes.Key, index) Then
                        ' The True argument is passed on to the resource manager's lookup; a
                        ' non-null result means the project holds a resource at the original
                        ' index.
                        If project.ResourceManager.GetResourceInfo(propertyIndexes.Key.ResourceType, propertyIndexes.Value, True) IsNot Nothing Then
                            index = propertyIndexes.Value
                        Else
                            index = -1
                        End If
                    End If
                    If index <> -1 Then
                        propertyIndexes.Key.EnableAndAcquireIndex(index)
                    Else
                        ' Disable Resource Management if the block has a reserved inactive resource
                        propertyIndexes.Key.ReleaseResource()
                        ' Resource management is switched off around Enabled = True so enabling
                        ' the property does not try to acquire a resource, then switched back on.
                        propertyIndexes.Key.DisableResourceManagement = True
                        propertyIndexes.Key.Enabled = True
                        propertyIndexes.Key.DisableResourceManagement = False

                        ' Detach the owner from its resource
                        If TypeOf propertyIndexes.Key.Owner Is IResourceDrivenContent Then
                            DirectCast(propertyIndexes.Key.Owner, IResourceDrivenContent).DeattachFromResource(Nothing)
                        End If
                    End If

                    ' Remove links from incompatible program-only ports
                    If TypeOf propertyIndexes.Key.Owner Is Block Then
                        ' Runs whether or not an index was found, so physical links on
                        ' program-only ports are dropped from every re-enabled block.
                        DeleteBlockLinksFromProgramOnlyPorts(CType(propertyIndexes.Key.Owner, Block))
                    End If
                End If
            Next
        End Sub

        Private Sub DeleteBlockLinksFromProgramOnlyPorts(block As Block)
            ' The link collections are copied with ToArray because Delete can change them during
            ' the loop. Only physical connections whose port on this block is program-only are
            ' removed.
            For Each ln As Link In block.IncomingLinks.ToArray()
                If ln.IsPhysicalConnection AndAlso ln.ToPort.ProgramOnly Then
                    ln.Delete()
                End If
            Next
            For Each ln As Link In block.OutgoingLinks.ToArray()
                If ln.IsPhysicalConnection AndAlso ln.FromPort.ProgramOnly Then
                    ln.Delete()
                End If
            Next
        End Sub

#End Region

#Region " Not public Methods "

        ''' <summary>
        ''' Copies every placeholder resource and relation into the temporary manager, then signals
        ''' that deserialization is complete, first to the manager and then to the snippet's
        ''' streaming context, once everything is in place.
        ''' </summary>
        Private Sub SetupResources()
            For Each resource As ResourceUsageInfo In m_PlaceHolder.Resources
                Me.m_TemporaryResourceManager.AddResourceInfo(resource)
            Next
            For Each relation As ResourceRelationship In m_PlaceHolder.ResourceRelations
                Me.m_TemporaryResourceManager.AddRelation(relation.FromResource, relation.ToResource, relation.Type)
            Next
            Me.m_TemporaryResourceManager.NotifyDeserializationProcessCompleted()
            m_PlaceHolder.SnippetStreamingContext.NotifyDeserializationProcessCompleted()
        End Sub

        ''' <summary>
        ''' Recreates in the project the relations whose source is the given snippet resource, but
        ''' only when HasToModifyProjectResource allows it with custom insertion checked. Targets
        ''' whose type is Internal on the project platform are skipped.
        ''' </summary>
        Private Sub InsertRelationsIntoManager(manager As ResourceManager, snippetResource As ResourceUsageInfo, projectResource As ResourceUsageInfo)
            If HasToModifyProjectResource(snippetResource, projectResource, manager, False, True) Then
                For Each relation As ResourceRelationship In m_TemporaryResourceManager.Relations
                    Dim resourceCreated As Boolean = False
                    If relation.FromResource Is snippetResource AndAlso (manager.Project.DevicePlatform.GetResourceMode(relation.ToResource.GetType) And ResourceMode.Internal) <> ResourceMode.Internal Then
                        Dim projectToResource As ResourceUsageInfo
                        ' A target already matched is reused; otherwise the next project resource
                        ' of that type is created and recorded, so later relations to the same
                        ' snippet target share it.
                        If m_ResourcesMatch.ContainsKey(relation.ToResource) Then
                            projectToResource = m_ResourcesMatch.Item(relation.ToResource)
                        Else
                            Try
                                ' The dynamic flag comes from the platform's resource mode for the
                                ' target type and is passed to CreateNextResource.
                                Dim dynamic As Boolean = (manager.Project.DevicePlatform.GetResourceMode(relation.ToResource.GetType) And ResourceMode.Dynamic) = ResourceMode.Dynamic
                                projectToResource = manager.CreateNextResource(relation.ToResource.GetType, Nothing, Nothing, dynamic)
                                m_ResourcesMatch.Add(relation.ToResource, projectToResource)
                            Catch ex As NoMoreResourceAvailableException
                                ' There is no available resource so do not try to create the resource
                                Continue For
                            End Try
                            resourceCreated = True
                        End If
                        ' Configuration is copied onto the target only for configurable resources,
                        ' and only when overriding or when the target was just created, so
                        ' existing project configurations are otherwise kept.
                        If m_OverrideConfiguration OrElse resourceCreated Then
                            If TypeOf relation.ToResource Is ConfigurableResource Then
                                projectToResource.Name = relation.ToResource.Name
                                projectToResource.Description = relation.ToResource.Description
                                DirectCast(relation.ToResource, ConfigurableResource).CopyTo(DirectCast(projectToResource, ConfigurableResource))
                                DirectCast(projectToResource, ConfigurableResource).Save()
                            End If
                        End If
                        ' Skipped relations never reach this point; every relation that does is
                        ' added between the two project resources with its original type.
                        manager.AddRelation(projectResource, projectToResource, relation.Type)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds snippet bindings so they point at project resources. Each binding is forced and
        ''' updates in both directions. A binding string is skipped when it has no Target, its first
        ''' query part does not resolve to a snippet resource, that resource has no project match,
        ''' or the project resource was not meant to be modified.
        ''' </summary>
        Private Sub InsertResourceBindingsIntoProject(project As Project)
            Dim restoreHelper As New ProjectBindingRestorationHelper(project)
            Dim options As New BindingCreationOptions()
            options.ForceBinding = True
            options.UpdateDirection = BindingUpdateDirection.SourceFromTarget Or BindingUpdateDirection.TargetFromSource
            For Each bindingString As String In m_PlaceHolder.BindingStrings
                Try
                    Dim parameters As ParameterInfoCollection = BindingStringFormatter.ScanBindingParameters(bindingString)
                    If Not parameters.HasParameterNamed("Target") Then Continue For
                    Dim queryInfo As ComplexQuerySchemeInfo = QuerySchemeFormatingHelper.ScanComplexQueryScheme(
                        DirectCast(parameters("Target"), IParameterInfo).Value)
                    If queryInfo.SchemeParts.Count = 0 Then Continue For
                    Dim snippetResource As ResourceUsageInfo = GetSnippetResourceFromQuery(project.QueryManager, queryInfo)
                    If snippetResource Is Nothing Then Continue For
                    Dim projectResource As ResourceUsageInfo = Nothing
                    m_ResourcesMatch.TryGetValue(snippetResource, projectResource)
                    If projectResource Is Nothing Then Continue For
                    If IsCustomInsertionRequired(snippetResource) Then
                        ' The indexer throws when no custom result was stored for this resource;
                        ' the Catch below turns that into skipping the binding.
                        Dim result As CustomProjectResourceInsertionResult = m_CustomProjectResourceInsertions(snippetResource)
                        If result Is Nothing OrElse Not result.ConfigurationOverriden Then Continue For
                    Else
                        If Not HasToModifyProjectResource(snippetResource, projectResource, project.ResourceManager, False, True) Then Continue For
                    End If
                    ' update query in function of project resource
                    If Not AdaptQueryForProjectResource(project.QueryManager, queryInfo, projectResource) Then Continue For
                    ' update original query
                    Dim modifiedTarget As String = QuerySchemeFormatingHelper.FormatComplexQueryScheme(queryInfo)
                    ' The original Quoted flag is kept so the rebuilt Target parameter is
                    ' formatted the same way as before.
                    parameters("Target") = New NamedParameterInfo("Target", modifiedTarget, DirectCast(parameters("Target"), IParameterInfo).Quoted)
                    ' create binding
                    restoreHelper.RestoreBinding(parameters, options)
                Catch ex As Exception

                End Try
            Next
        End Sub

        ''' <summary>
        ''' Only the first scheme part is examined. It must use the resource query scheme, and it is
        ''' resolved against the placeholder's resources, so the result is a snippet resource rather
        ''' than a project one.
        ''' </summary>
        Private Function GetSnippetResourceFromQuery(queryManager As QueryManager, queryInfo As ComplexQuerySchemeInfo) As ResourceUsageInfo
            If queryInfo.SchemeParts.Count = 0 Then Return Nothing

            Dim scheme As ResourceQueryScheme = queryManager.GetQueryScheme(Of ResourceQueryScheme)()

            If scheme IsNot Nothing AndAlso queryInfo.SchemeParts(0).SchemeKey = scheme.Key Then
                Return CType(scheme.ResolveObjectFromQuery(m_PlaceHolder.Resources, Nothing, queryInfo.SchemeParts(0).SchemeQuery), ResourceUsageInfo)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Replaces the first scheme part with a name-based query built for the project resource
        ''' and leaves the other parts unchanged. Returns False when there is no part or the first
        ''' part uses another scheme.
        ''' </summary>
        Private Function AdaptQueryForProjectResource(queryManager As QueryManager, queryInfo As ComplexQuerySchemeInfo, projectResource As ResourceUsageInfo) As Boolean
            If queryInfo.SchemeParts.Count = 0 Then Return False

            Dim scheme As ResourceQueryScheme = queryManager.GetQueryScheme(Of ResourceQueryScheme)()

            If scheme IsNot Nothing AndAlso queryInfo.SchemeParts(0).SchemeKey = scheme.Key Then
                Dim schemeQuery As String = scheme.BuildObjectQuery(queryManager.RootDataSource, projectResource, queryManager.QueryContext, New QueryBuildingOptions() With {.RepresentationMode = QueryRepresentation.NameQuery})
                queryInfo.SchemeParts(0) = New SimpleQuerySchemeInfo(scheme.Key, schemeQuery)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This method apply an offset on all the object located by default near the top-left corner.
        ''' </summary>
        ''' <param name="snippet"></param>
        ''' <param name="basePosition"></param>
        ''' <remarks>
        ''' The test if snippet.count>0 is usefull for exemple when the code 
        ''' snippet is availabe in the ResourceAging programm and has no object
        ''' </remarks>
        Public Shared Sub ApplyLocationOffset(snippet As GraphicalObjectCollection, basePosition As Point)
            ' Moves the snippet so its top-left bound lands on basePosition. The smallest X and
            ' smallest Y may come from different objects. Example: leftmost X = 40, topmost Y = 25
            ' and base (100,200) give offset (60,175), so an object at (40,25) moves to (100,200).
            ' Sorting reorders the collection as a side effect.
            If snippet.Count <> 0 Then
                Dim sourceOffset As New Point(0, 0)
                snippet.SortByHorizontalLocation(True)
                sourceOffset.X = 0 - snippet.Item(0).Location.X
                snippet.SortByVerticalLocation(True)
                sourceOffset.Y = 0 - snippet.Item(0).Location.Y
                sourceOffset.Offset(basePosition)
                For Each obj As IGraphicalObject In snippet
                    Dim newObjLocation As Point = obj.Location
                    newObjLocation.Offset(sourceOffset)
                    obj.Location = newObjLocation
                Next
            End If
        End Sub

#End Region

#Region " State "

        ''' <summary>
        ''' Each saved state is applied to its target block with the source-to-target block mapping;
        ''' nothing happens when the placeholder has no saved states.
        ''' </summary>
        Private Sub RestoreBlockStates()
            If m_PlaceHolder.TargetBlockStates IsNot Nothing Then
                For Each pair As KeyValuePair(Of Blocks.Block, Blocks.BlockState) In m_PlaceHolder.TargetBlockStates
                    pair.Value.Restore(pair.Key, m_PlaceHolder.SourceTargetBlockMapping)
                Next
            End If
        End Sub

#End Region

#Region " Limited resources "

        ''' <summary>
        ''' Starts from the top-level objects; blocks inside composites are reached by the recursion
        ''' in FillLimitedResourcesPropertiesFromBlock.
        ''' </summary>
        Private Sub ReadLimitedResourcesProperties()
            Me.m_LimitedResourceProperties = New List(Of LimitedResourceProperty)
            For Each obj As IGraphicalObject In Me.m_Objects
                If TypeOf obj Is Blocks.Block Then
                    FillLimitedResourcesPropertiesFromBlock(DirectCast(obj, Blocks.Block))
                End If
            Next
        End Sub

        Private Sub FillLimitedResourcesPropertiesFromBlock(ByVal block As Blocks.Block)
            For Each prop As ShapeProperty In block.Properties
                ' Only properties that are managed, enabled and hold an index of zero or more
                ' qualify. Non-configurable resource types are released. Configurable types
                ' supported by the temporary platform are recorded and disabled. Configurable
                ' types that are not supported are left untouched.
                If TypeOf prop Is LimitedResourceProperty AndAlso Not DirectCast(prop, LimitedResourceProperty).DisableResourceManagement AndAlso DirectCast(prop, LimitedResourceProperty).Enabled AndAlso DirectCast(prop, LimitedResourceProperty).ResourceIndex >= 0 Then
                    If Not DirectCast(prop, LimitedResourceProperty).ResourceType.IsSubclassOf(GetType(ConfigurableResource)) Then
                        DirectCast(prop, LimitedResourceProperty).ReleaseResource()
                    Else
                        If Me.m_TemporaryProject.DevicePlatform.IsResourceSupported(DirectCast(prop, LimitedResourceProperty).ResourceType) Then
                            Me.m_LimitedResourceProperties.Add(DirectCast(prop, LimitedResourceProperty))
                            ' The property is already in the list here, so the duplicate search
                            ' has to skip the property itself.
                            AddLimitedResourceToListOfDuplicates(DirectCast(prop, LimitedResourceProperty))
                            Me.m_PropertyIndexesBeforeAdd.Add(DirectCast(prop, LimitedResourceProperty), DirectCast(prop, LimitedResourceProperty).ResourceIndex)
                            DirectCast(prop, LimitedResourceProperty).Enabled = False
                        End If
                    End If
                End If
            Next
            '--------------------------------------------------------------------------------------------
            ' Be carefull in some version we make possible to copy blocks inside composites.
            ' So,
            ' If you do not follow the recursive structure, some limited properties will not be updated.
            '--------------------------------------------------------------------------------------------
            Dim composite As CompositeBlock = TryCast(block, CompositeBlock)
            ' Only user-customizable composites are walked; blocks inside other composites are not
            ' collected.
            If composite IsNot Nothing AndAlso composite.UserCustomizable Then
                For Each innerObj As Shape In composite.Shapes
                    If TypeOf innerObj Is Blocks.Block Then
                        FillLimitedResourcesPropertiesFromBlock(DirectCast(innerObj, Blocks.Block))
                    End If
                Next
            End If
        End Sub

        '----------------------------------------------------------------------------------------------
        ' AddLimitedResourceToListOfDuplicates
        ' This function detects if the list of LimitedResourcesReference contains an equivance.
        ' We ok for that the both do not have the same resource type and the same resource number.
        '----------------------------------------------------------------------------------------------
        Private Sub AddLimitedResourceToListOfDuplicates(propToAdd As LimitedResourceProperty)
            ' Records the list position of the first earlier property with the same resource type
            ' and index. Example: A(T,2), B(T,5), C(T,2) gives A → -1, B → -1, C → 0. The first
            ' match is always the earliest occurrence, so a duplicate always points at a property
            ' that maps to -1.
            For Each prop As LimitedResourceProperty In Me.m_LimitedResourceProperties
                If prop IsNot propToAdd AndAlso prop.ResourceType Is propToAdd.ResourceType AndAlso
                prop.ResourceIndex = propToAdd.ResourceIndex Then
                    Me.m_PropertyDuplicatesIndex.Add(propToAdd, Me.m_LimitedResourceProperties.IndexOf(prop))
                    Exit Sub
                End If
            Next
            Me.m_PropertyDuplicatesIndex.Add(propToAdd, -1)
        End Sub

        Private Sub AddObjectsToDocument(drawingDocument As IDrawingDocument)
            ' Iterates over a copy because adding an exported port to a non-composite document
            ' removes that port from the snippet collection.
            For Each obj As IGraphicalObject In Me.m_Objects.ToArray()
                AddObject(obj, drawingDocument)
            Next
            ' Exported-port links are rebuilt only after every object is added, so both ends of
            ' each link exist in the target.
            CreateExportedPortLinks()
        End Sub

        '-------------------------
        '  AddObject
        '  Add Shapes, Link, and ExportedPorts.
        '--------------------------
        Private Sub AddObject(obj As IGraphicalObject, drawingDocument As IDrawingDocument)
            ' A resource shortage only skips and logs this object; any other exception reaches
            ' AddCodeSnippetInDrawing, which undoes the whole insertion.
            Try
                If TypeOf obj Is Shapes.Shape Then
                    AddShape(DirectCast(obj, Shapes.Shape), drawingDocument)

                ElseIf TypeOf obj Is ExportedInputPort Then
                    AddExportedInputPort(DirectCast(obj, ExportedInputPort), drawingDocument)

                ElseIf TypeOf obj Is ExportedOutputPort Then
                    AddExportedOutputPort(DirectCast(obj, ExportedOutputPort), drawingDocument)
                End If
            Catch ex As NoMoreResourceAvailableException
                ErrorManager.LogError(ex, "Unable to add object '" & obj.Name & "'. The error was: ")
            End Try

        End Sub

        ''' <summary>
        ''' Links are recorded from the source block's outgoing list, so each link between snippet
        ''' blocks gets one CreateLink command.
        ''' </summary>
        Private Sub AddShape(shape As Shapes.Shape, drawingDocument As IDrawingDocument)
            AddShapeToDocumentShapes(shape, drawingDocument.Shapes)
            Me.m_UndoCommand.Commands.Add(New Commands.AddShape(drawingDocument, shape))
            If TypeOf shape Is Blocks.Block Then
                AddLinksToCommand(DirectCast(shape, Blocks.Block).OutgoingLinks)
                UpdateEnumerationPortsMatch(shape)
            End If
        End Sub

        ''' <summary>
        ''' Lower-casing both keys makes later lookups case-insensitive. Example: manager "Abc" and
        ''' enumeration "Mode" give "abc:mode". Ports of blocks inside user-customizable composites
        ''' are included through the recursion.
        ''' </summary>
        Private Sub UpdateEnumerationPortsMatch(ByVal shape As Shape)
            For Each outputPort As Blocks.IOutputPort In CType(shape, Blocks.Block).OutputPorts
                If TypeOf outputPort.Format Is Blocks.EnumFormat Then
                    Dim eformat As Blocks.EnumFormat = CType(outputPort.Format, Blocks.EnumFormat)
                    Dim key As String = eformat.ManagerKey.ToLower() & ":" & eformat.EnumerationKey.ToLower()
                    If Not Me.m_EnumerationPortsMatch.ContainsKey(key) Then
                        Me.m_EnumerationPortsMatch.Add(key, New List(Of Blocks.IOutputPort)())
                    End If
                    Me.m_EnumerationPortsMatch(key).Add(outputPort)
                End If
            Next
            If TypeOf shape Is CompositeBlock AndAlso CType(shape, CompositeBlock).UserCustomizable Then
                For Each innerShape As Shape In CType(shape, CompositeBlock).Shapes
                    If TypeOf innerShape Is Block Then UpdateEnumerationPortsMatch(innerShape)
                Next
            End If
        End Sub

        Private Sub AddShapeToDocumentShapes(shape As Shapes.Shape, documentShapes As Shapes.ShapeCollection)
            If TypeOf shape Is Blocks.OutgoingTag Then
                AddOutgoingTagToDocumentShapes(TryCast(shape, Blocks.OutgoingTag), documentShapes)
                Return
            End If

            documentShapes.Add(shape)
        End Sub

        ''' <summary>
        ''' Compares the tag name before and after it is added to the document shapes. If the
        ''' collection renamed it, the old name is mapped to the new one, and a later tag with the
        ''' same old name overwrites the entry.
        ''' </summary>
        Private Sub AddOutgoingTagToDocumentShapes(tag As Blocks.OutgoingTag, documentShapes As Shapes.ShapeCollection)
            Dim currentTagName As String = String.Empty
            currentTagName = tag.TagName

            documentShapes.Add(tag)

            Dim newTagName As String = String.Empty
            newTagName = tag.TagName

            If Not String.IsNullOrEmpty(currentTagName) AndAlso Not currentTagName.Equals(newTagName) Then
                Me.m_RegeneratedOutgoingTagNames.Item(currentTagName) = newTagName
            End If
        End Sub

        ''' <summary>
        ''' A plain document cannot hold exported ports, so the port's links are detached from the
        ''' inner blocks and the port is dropped from the snippet. A composite gets a uniquely named
        ''' copy of the port instead, and its links are queued for rebuilding.
        ''' </summary>
        Private Sub AddExportedInputPort(port As Blocks.ExportedInputPort, drawingDocument As IDrawingDocument)
            Dim composite As CompositeBlock = TryCast(drawingDocument, CompositeBlock)
            If composite Is Nothing Then
                For Each lnk As Blocks.Link In port.GetOutgoingLinks()
                    lnk.ToPort.Block.IncomingLinks.Remove(lnk)
                Next
                m_PlaceHolder.Snippet.Remove(port)
            Else
                Me.m_ExportedPortLinksToRecreate.AddRange(port.GetOutgoingLinks())
                port.Name = composite.InputPorts.GetUniquePortName(port.Name)
                port.SetBlock(composite)
                composite.InputPorts.Add(port)
                Me.m_UndoCommand.Commands.Add(New AddExportedPort(composite, port))
            End If
        End Sub

        ''' <summary>
        ''' Same handling as for input ports; an output port has at most one incoming link, which is
        ''' detached or queued.
        ''' </summary>
        Private Sub AddExportedOutputPort(port As Blocks.ExportedOutputPort, drawingDocument As IDrawingDocument)
            Dim composite As CompositeBlock = TryCast(drawingDocument, CompositeBlock)
            If composite Is Nothing Then
                Dim incomingLink As Blocks.Link = port.GetIncomingLink()
                If incomingLink IsNot Nothing Then
                    incomingLink.FromPort.Block.OutgoingLinks.Remove(incomingLink)
                End If
                m_PlaceHolder.Snippet.Remove(port)
            Else
                If port.GetIncomingLink() IsNot Nothing Then
                    Me.m_ExportedPortLinksToRecreate.Add(port.GetIncomingLink())
                End If
                port.Name = composite.OutputPorts.GetUniquePortName(port.Name)
                port.SetBlock(composite)
                composite.OutputPorts.Add(port)
                Me.m_UndoCommand.Commands.Add(New AddExportedPort(composite, port))
            End If
        End Sub

        ''' <summary>
        ''' Each queued link is removed from both blocks and created again between the same ports.
        ''' The new link is then read back from the target port's incoming link, so the undo command
        ''' refers to the link that exists now.
        ''' </summary>
        Private Sub CreateExportedPortLinks()
            For Each lnk As Blocks.Link In Me.m_ExportedPortLinksToRecreate
                lnk.ToPort.Block.IncomingLinks.Remove(lnk)
                lnk.FromPort.Block.OutgoingLinks.Remove(lnk)
                Blocks.Block.CreateLink(lnk.FromPort, lnk.ToPort)
                lnk = lnk.ToPort.GetIncomingLink()
                Me.m_UndoCommand.Commands.Add(New CreateLink(lnk))
            Next
        End Sub

        ''' <summary>
        ''' Links leaving an exported input port are recorded only when that port's composite is
        ''' user-customizable; every other link is always recorded.
        ''' </summary>
        Private Sub AddLinksToCommand(links As IEnumerable(Of Link))
            For Each lnk As Blocks.Link In links
                If TypeOf lnk.FromPort Is Blocks.ExportedInputPort AndAlso DirectCast(lnk.FromPort.Block, Blocks.CompositeBlock).UserCustomizable Then
                    Me.m_UndoCommand.Commands.Add(New CreateLink(lnk))
                ElseIf Not TypeOf lnk.FromPort Is Blocks.ExportedInputPort Then
                    Me.m_UndoCommand.Commands.Add(New CreateLink(lnk))
                End If
            Next
        End Sub

        '-----------------------------------------------------------------------------------------
        '   ResolveRegeneratedTagNames
        '   if several OutgoingTag in the "snippet" have the same name, at the paste time, the
        '   OutgoingTag UI will possibly change the corresponding Tag name.
        '   So, we have to follow the RegeneratedTagNames of the outgoing tags and use these
        '   names for the corresponding incoming tags.
        '------------------------------------------------------------------------------------------
        Private Sub ResolveRegeneratedTagNames()
            ' Only top-level incoming tags are renamed, and this must run after every outgoing tag
            ' has been added so the rename map is complete.
            For Each obj As IGraphicalObject In m_Objects
                If TypeOf obj Is Blocks.IncomingTag Then
                    ResolveRegeneratedTagName(DirectCast(obj, Blocks.IncomingTag))
                End If
            Next
        End Sub

        Private Sub ResolveRegeneratedTagName(tag As IncomingTag)
            If Me.m_RegeneratedOutgoingTagNames.ContainsKey(tag.TagName) Then
                tag.TagName = Me.m_RegeneratedOutgoingTagNames(tag.TagName)
            End If
        End Sub
#End Region

#Region " Resources "

        ''' <summary>
        ''' Looks up each property's snippet resource by type and original index. No configurable
        ''' resource found: the property is enabled without resource management. Platform does not
        ''' support the type: the property stays disabled for ReEnableLimitedResourceProperties.
        ''' Otherwise InsertResource matches it to a project resource.
        ''' </summary>
        Private Sub AddLimitedResourceProperties(project As Project)
            For Each limitedProp As LimitedResourceProperty In Me.m_LimitedResourceProperties
                Dim snippetResource As ConfigurableResource = TryCast(Me.m_PlaceHolder.Resources.GetResource(limitedProp.ResourceType, Me.m_PropertyIndexesBeforeAdd(limitedProp)), ConfigurableResource)
                If snippetResource Is Nothing Then
                    limitedProp.DisableResourceManagement = True
                    limitedProp.Enabled = True
                    limitedProp.DisableResourceManagement = False
                Else
                    If project.DevicePlatform.IsResourceSupported(snippetResource.GetType) Then
                        InsertResource(limitedProp, snippetResource, project)
                    End If
                End If
            Next

            ' Iterates over a snapshot because InsertRelationsIntoManager adds new entries to
            ' m_ResourcesMatch, and changing a Dictionary while enumerating it throws.
            Dim uniqueResources As Dictionary(Of ResourceUsageInfo, ResourceUsageInfo) = Me.m_ResourcesMatch.ToDictionary(Function(entry As KeyValuePair(Of ResourceUsageInfo, ResourceUsageInfo)) entry.Key, Function(entry As KeyValuePair(Of ResourceUsageInfo, ResourceUsageInfo)) entry.Value)
            For Each entry As KeyValuePair(Of ResourceUsageInfo, ResourceUsageInfo) In uniqueResources
                ' Custom insertion is not checked here, so custom-inserted resources are still
                ' queued for device configuration, while InsertRelationsIntoManager checks again
                ' and skips their relations.
                If HasToModifyProjectResource(entry.Key, entry.Value, project.ResourceManager, False, False) Then
                    InsertRelationsIntoManager(project.ResourceManager, entry.Key, entry.Value)
                    m_ResourcesToConfigure.Add(DirectCast(entry.Value, ConfigurableResource))
                End If
            Next

            ' Bindings are rebuilt last because they need the complete snippet-to-project resource
            ' map.
            InsertResourceBindingsIntoProject(project)
        End Sub

        Private Sub InsertResource(limitedProp As LimitedResourceProperty, snippetResource As ConfigurableResource, project As Project)
            ' When a second property refers to an already matched snippet resource, it gets that
            ' project resource's index and nothing new is created.
            If Me.m_ResourcesMatch.ContainsKey(snippetResource) Then
                Me.m_PropertyIndexesAfterAdd.Add(limitedProp, Me.m_ResourcesMatch.Item(snippetResource).Index)
                Return
            End If
            Dim index As Integer
            Try
                index = GetResourceIndexToInsert(limitedProp, snippetResource, project)
            Catch ex As NoMoreResourceAvailableException
                ' With no free resource, the original index capped at the platform maximum is
                ' kept. Example: original 7, maximum 5 gives index 5, and the message shows 6
                ' because it counts from one.
                index = Math.Min(project.DevicePlatform.GetResourceMaximumIndex(limitedProp.ResourceType), Me.m_PropertyIndexesBeforeAdd.Item(limitedProp))
                ErrorManager.LogMessage("The number of the block '" & limitedProp.Owner.Name & "' cannot be auto incremented since no more resources are available. The number has been kept to " & (index + 1) & ".", "Auto Increment Block Number", MessageSeverity.Info)
            End Try
            Dim projectResource As ConfigurableResource = Nothing
            If IsCustomInsertionRequired(snippetResource) Then
                ' give total control of the project resource creation to the snippet resource
                Dim result As CustomProjectResourceInsertionResult = DirectCast(snippetResource, ICustomProjectResourceInsertion).InsertIntoProject(Me, project, index, (Me.m_OverrideConfiguration And Not Me.IsLocalProject))
                If result.Resource IsNot Nothing Then
                    Me.m_CustomProjectResourceInsertions.Item(snippetResource) = result
                    projectResource = DirectCast(result.Resource, ConfigurableResource)
                    ' Custom-inserted resources always have their current name and description
                    ' captured, so they are written back after insertion unless overriding in a
                    ' non-local paste.
                    Me.m_PreconfiguredResources.Item(projectResource) = New Tuple(Of String, String)(projectResource.Name, projectResource.Description)
                End If
            Else
                ' An index of -1 creates no project resource, so the property stays disabled and
                ' is handled by ReEnableLimitedResourceProperties.
                If index > -1 Then
                    ' The lookup before CreateInactiveResource tells whether the project already
                    ' had a resource at this index. Only such existing, inactive and configured
                    ' resources are registered as preconfigured.
                    Dim creationResult As ResourceUsageInfo = project.ResourceManager.GetResourceInfo(limitedProp.ResourceType, index, True)
                    Dim resourceWasMissing As Boolean = creationResult Is Nothing

                    projectResource = DirectCast(project.ResourceManager.CreateInactiveResource(limitedProp.ResourceType, index), ConfigurableResource)

                    ' Registering preconfigured resources
                    If Not resourceWasMissing AndAlso projectResource IsNot Nothing AndAlso Not projectResource.Active Then
                        Dim projectResourceConfigured As Boolean = False
                        If TypeOf projectResource Is ConfigurableResource Then
                            projectResourceConfigured = projectResource.IsConfigured
                        End If
                        If projectResourceConfigured Then Me.m_PreconfiguredResources.Item(projectResource) = New Tuple(Of String, String)(projectResource.Name, projectResource.Description)
                    End If
                End If
            End If
            If projectResource IsNot Nothing Then
                Me.m_ResourcesMatch.Add(snippetResource, projectResource)
                Me.m_PropertyIndexesAfterAdd.Add(limitedProp, projectResource.Index)
                ' CanCopyTo is checked here as well. When copying is allowed, dynamic non-internal
                ' resources that depend on the project resource are deleted before saving.
                If MyClass.HasToModifyProjectResource(snippetResource, projectResource, project.ResourceManager, True, True) Then
                    CopyResource(snippetResource, projectResource)
                    For Each dependency As ResourceRelationship In projectResource.GetRelationsAsSource()
                        ' Internal resources should handle themselves internal deps
                        Dim toResourceMode As ResourceMode = project.DevicePlatform.GetResourceMode(dependency.ToResource.GetType)
                        ' Comparing the masked value with Nothing tests that the Internal bit is
                        ' clear, since Nothing equals zero for an enumeration.
                        If (toResourceMode And ResourceMode.Dynamic) = ResourceMode.Dynamic AndAlso (toResourceMode And ResourceMode.Internal) = Nothing Then dependency.ToResource.Delete()
                    Next
                    projectResource.Save()
                End If
                ' The matched resource is activated whether or not its configuration was copied.
                projectResource.Active = True
            End If
        End Sub

        ''' <summary>
        ''' Bindings that target the project resource are disposed before its properties are
        ''' overwritten. Name and description are assigned before CopyTo, so they stay changed even
        ''' if the copy then throws.
        ''' </summary>
        Private Sub CopyResource(snippetResource As ConfigurableResource, projectResource As ConfigurableResource)
            Try
                If TypeOf projectResource Is IObjectPropertyContainer Then
                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(DirectCast(projectResource, IObjectPropertyContainer), True)
                End If
                ' copy properties from snippet resource to project resource
                projectResource.Name = snippetResource.Name
                projectResource.Description = snippetResource.Description
                snippetResource.CopyTo(projectResource)
            Catch ex As NoMoreResourceAvailableException
                Dim validInActive As Boolean = True
                ' A shortage is logged and swallowed only when the resource type's
                ' DefaultResourceMode attribute includes AutoDisable; otherwise the exception is
                ' rethrown to the caller.
                If ex.ResourceType.IsDefined(GetType(DefaultResourceModeAttribute), True) AndAlso
                    (CType(ex.ResourceType.GetCustomAttributes(GetType(DefaultResourceModeAttribute), True)(0), DefaultResourceModeAttribute).Mode And ResourceMode.AutoDisable) = ResourceMode.AutoDisable Then
                    ErrorManager.LogMessage("Unable to copy properties for resource '" & projectResource.Name & "'. The error was: " & ex.Message, "Copy Resource", MessageSeverity.Info)
                    validInActive = False
                End If
                If validInActive Then Throw
            End Try
        End Sub

        ''' <summary>
        ''' Chooses the project index for a property. It is redirected when the type is dynamic and
        ''' always active and the snippet comes from another project. With auto-increment or
        ''' redirection, the first occurrence asks the helper, using ToNew when redirecting, and
        ''' duplicates reuse the earlier property's result or -1. Otherwise the original index is
        ''' kept, capped at the platform maximum.
        ''' </summary>
        Private Function GetResourceIndexToInsert(limitedProp As LimitedResourceProperty, snippetResource As ConfigurableResource, project As Project) As Integer
            ' Define if it is needed to redirect the block to a newly created resource
            Dim mode As ResourceMode = project.DevicePlatform.GetResourceMode(limitedProp.ResourceType)
            Dim isDynamic As Boolean = ((mode And ResourceMode.Dynamic) = ResourceMode.Dynamic)
            Dim SAlwaysActive As Boolean = ((mode And ResourceMode.AlwaysActive) = ResourceMode.AlwaysActive)
            Dim isFixedIndex As Boolean = ((mode And ResourceMode.PlatformDefinedIndexes) = ResourceMode.PlatformDefinedIndexes)

            Dim resourceIndexToInsert As Integer
            Dim blockNeedsToBeRedirected As Boolean = (isDynamic AndAlso SAlwaysActive AndAlso Not Me.m_IsLocalProject)
            If Me.m_AutoIncrementNumbers OrElse blockNeedsToBeRedirected Then
                If Me.m_PropertyDuplicatesIndex.Item(limitedProp) < 0 Then
                    ' In a local project the original index is passed as occupied to the helper;
                    ' from another project -1 is passed.
                    Dim occupiedIndex As Integer = If(Me.m_IsLocalProject, Me.m_PropertyIndexesBeforeAdd.Item(limitedProp), -1)
                    Dim incrementMode As Global.Braretix.Gpl.Model.CodeLibrary.AutoIncrementMode = If(blockNeedsToBeRedirected, Global.Braretix.Gpl.Model.CodeLibrary.AutoIncrementMode.ToNew, Me.AutoIncrementMode)
                    resourceIndexToInsert = Me.CreateAutoIncrementHelper(snippetResource, project).AutoIncrement(incrementMode, limitedProp.ResourceType, occupiedIndex)
                Else
                    If Not Me.m_PropertyIndexesAfterAdd.TryGetValue(Me.m_LimitedResourceProperties.Item(Me.m_PropertyDuplicatesIndex.Item(limitedProp)), resourceIndexToInsert) Then
                        resourceIndexToInsert = -1
                    End If
                End If
            Else
                resourceIndexToInsert = Math.Min(project.DevicePlatform.GetResourceMaximumIndex(limitedProp.ResourceType), Me.m_PropertyIndexesBeforeAdd.Item(limitedProp))
            End If

            ' If resource indexes are platform defined and index is a reserved one, mark the resource for insertion as a code placeholder resource
            If isFixedIndex AndAlso Not project.DevicePlatform.GetAvailableResourceIndexes(project, limitedProp.ResourceType).Contains(resourceIndexToInsert) Then
                resourceIndexToInsert = -1
            End If
            Return resourceIndexToInsert
        End Function

        ''' <summary>
        ''' Counts a resource as taken when a block uses it, or when a property handled earlier in
        ''' this insertion was given that type and index. This keeps auto-increment from assigning
        ''' one index twice before users are attached.
        ''' </summary>
        Private Function IsResourceAssociatedWithBlockCallback(resource As ResourceUsageInfo) As Boolean
            If resource.ResourceUsers.Any(Function(u) TypeOf u.[User] Is Blocks.Block) OrElse m_PropertyIndexesAfterAdd.Any(Function(p) p.Key.ResourceType Is resource.[GetType] AndAlso p.Value = resource.Index) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' A snippet resource can supply its own auto-increment helper; otherwise the platform
        ''' creates one. Helpers that depend on block association get the predicate above.
        ''' </summary>
        Private Function CreateAutoIncrementHelper(snippetResource As ConfigurableResource, project As Project) As AutoIncrementHelper
            Dim helper As AutoIncrementHelper
            If TypeOf snippetResource Is ICustomAutoIncrementationProvider Then
                helper = DirectCast(snippetResource, ICustomAutoIncrementationProvider).ProvideAutoIncrementHelper(project)
            Else
                helper = project.DevicePlatform.CreateAutoIncrementHelper(project)
            End If
            If TypeOf helper Is IBlockAssociationDriven Then
                DirectCast(helper, IBlockAssociationDriven).BlockAssociationPredicate = AddressOf IsResourceAssociatedWithBlockCallback
            End If
            Return helper
        End Function

        '---------------------------------------------------------------------------------
        ' UpdateEnumerationPortsFormat()
        ' This function does nothing if the "port formats" are already what they should be.
        '---------------------------------------------------------------------------------
        Public Sub UpdateEnumerationPortsFormat(fullKey As String, customEnum As Enumeration)
            ' Empty keys or a null enumeration do nothing. Each recorded port gets a new
            ' EnumFormat built from the enumeration's manager key and key. Its entry is then
            ' removed from any saved state of its block, so that state no longer carries a format
            ' for that port.
            If String.IsNullOrEmpty(fullKey) OrElse customEnum Is Nothing Then Return
            fullKey = fullKey.ToLower()
            If Me.m_EnumerationPortsMatch.ContainsKey(fullKey) Then
                For Each port As IOutputPort In Me.m_EnumerationPortsMatch.Item(fullKey)
                    port.Format = New Blocks.EnumFormat(customEnum.ManagerKey, customEnum.Key)
                    If Me.m_PlaceHolder.TargetBlockStates IsNot Nothing AndAlso Me.m_PlaceHolder.TargetBlockStates.ContainsKey(port.Block) Then
                        Me.m_PlaceHolder.TargetBlockStates.Item(port.Block).RemovePortFormat(port)
                    End If
                Next
            End If
        End Sub

        Public Sub RegisterCustomEnumerationInTemporaryProject(customEnumeration As Enumeration)
            ' Works on a clone so the temporary project never shares the caller's enumeration
            ' instance.
            Dim enumClone As Enumeration = customEnumeration?.Clone()
            If EnumerationHelper.IsCustomEnumeration(enumClone) Then
                Dim index As Integer = m_TemporaryProject.CustomEnumerations.Enumerations.IndexOf(enumClone.Key)
                ' A new enumeration is placed at its id minus one by padding with filler entries.
                ' Example: id 5 gives index 4; with 2 entries, two fillers are added and the clone
                ' becomes entry 4. An existing key is replaced in place.
                If index = -1 Then
                    index = EnumerationHelper.ExtractEnumerationId(enumClone) - 1
                    For i As Integer = 1 To index - m_TemporaryProject.CustomEnumerations.Enumerations.Count
                        m_TemporaryProject.CustomEnumerations.Enumerations.Add(New Enumeration(" "))
                    Next
                    m_TemporaryProject.CustomEnumerations.Enumerations.Add(enumClone)
                Else
                    m_TemporaryProject.CustomEnumerations.Enumerations(index) = enumClone
                End If
            End If
        End Sub

        '--------------------------------------------------------------------------------------
        'AddEnumerationsToProject
        'This function adds the required custom enumerations in the complete project.
        'if the project contained an enumeration with a name the same as the one in the snippet,
        'the project enumeration is not replaced by the one defined in the snippet.
        'The "Format" of all the output ports of all the objects will be updated
        'in function of the corresponding enumeration defined in the Complete project.
        '--------------------------------------------------------------------------------------
        Private Sub AddEnumerationsToProject(project As Project)
            ' Each snippet enumeration goes to the platform manager whose key matches
            ' case-insensitively, with the last match winning; without a match it goes to the
            ' project's custom enumerations.
            Dim manager As CustomEnumerations.IEnumerationManager
            Dim availableEnumerationManagers As List(Of IEnumerationManager) = project.DevicePlatform.GetEnumerationManagers(project)
            For Each snippetEnumeration As Enumeration In Me.m_PlaceHolder.Enumerations
                manager = project.CustomEnumerations
                For Each availableEM As IEnumerationManager In availableEnumerationManagers
                    If availableEM.ManagerKey.Equals(snippetEnumeration.ManagerKey, StringComparison.InvariantCultureIgnoreCase) Then
                        manager = availableEM
                    End If
                Next

                Dim snippetEnumFullKey As String = ""
                ' An empty manager key falls back to the "ce" prefix, giving keys like "ce:mode"
                ' that match the ones built in UpdateEnumerationPortsMatch.
                If String.IsNullOrEmpty(snippetEnumeration.ManagerKey) Then
                    snippetEnumFullKey = "CE".ToLower() & ":" & snippetEnumeration.Key.ToLower()
                Else
                    snippetEnumFullKey = snippetEnumeration.ManagerKey.ToLower() & ":" & snippetEnumeration.Key.ToLower()
                End If
                If Not manager.Enumerations.ContainsName(snippetEnumeration.Name) Then
                    manager.Enumerations.Add(snippetEnumeration.Clone)
                End If
                ' An enumeration with the same name that was already in the project wins, so ports
                ' take the project's version rather than the snippet's.
                snippetEnumeration = manager.GetEnumerationFromName(snippetEnumeration.Name)
                MyClass.UpdateEnumerationPortsFormat(snippetEnumFullKey, snippetEnumeration)
            Next
        End Sub

#End Region

#Region " Private methods"

        ''' <summary>
        ''' Decides whether snippet data overwrites a project resource. From another project: true
        ''' for dynamic, always-active types, otherwise true only when overriding. In the local
        ''' project: true only when the project resource has no users and, when preconfigured
        ''' resources are used, it is not registered as preconfigured. The two verify flags can
        ''' first force False.
        ''' </summary>
        Private Function HasToModifyProjectResource(snippetResource As ResourceUsageInfo, projectResource As ResourceUsageInfo, manager As ResourceManager, verifyCopyTo As Boolean, verifyCustomInsertion As Boolean) As Boolean
            Dim mode As ResourceMode = manager.Project.DevicePlatform.GetResourceMode(snippetResource.GetType)
            Dim isDynamic As Boolean = ((mode And ResourceMode.Dynamic) = ResourceMode.Dynamic)
            Dim isAlwaysActive As Boolean = ((mode And ResourceMode.AlwaysActive) = ResourceMode.AlwaysActive)

            If verifyCustomInsertion AndAlso IsCustomInsertionRequired(snippetResource) Then Return False
            If verifyCopyTo AndAlso TypeOf snippetResource Is ConfigurableResource AndAlso Not DirectCast(snippetResource, ConfigurableResource).CanCopyTo(DirectCast(projectResource, ConfigurableResource)) Then Return False

            If isDynamic AndAlso isAlwaysActive AndAlso Not Me.m_IsLocalProject Then
                Return True
            ElseIf Not (isDynamic And isAlwaysActive) AndAlso Me.m_OverrideConfiguration And Not m_IsLocalProject Then
                Return True
            ElseIf Me.m_IsLocalProject AndAlso projectResource.ResourceUsers.Count = 0 Then
                If Me.m_UsePreconfiguredResources Then
                    Return Not Me.m_PreconfiguredResources.ContainsKey(projectResource)
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function

        Private Function IsCustomInsertionRequired(snippetResource As ResourceUsageInfo) As Boolean
            ' AndAlso binds tighter than OrElse. Conditional types require custom insertion only
            ' when RequiresCustomInsertion is true; other ICustomProjectResourceInsertion types
            ' always do.
            If TypeOf snippetResource Is IConditionalCustomProjectResourceInsertion AndAlso DirectCast(snippetResource, IConditionalCustomProjectResourceInsertion).RequiresCustomInsertion OrElse
                TypeOf snippetResource Is ICustomProjectResourceInsertion AndAlso Not TypeOf snippetResource Is IConditionalCustomProjectResourceInsertion Then
                Return True
            End If
            Return False
        End Function


#End Region

#Region " Snippet created resources "
        ''' <summary>
        ''' Attached for the duration of AddCodeSnippetInDrawing and detached in its Finally block.
        ''' </summary>
        Private Sub RegisterResourceManagerEventHandlers(resourceManager As ResourceManager)
            AddHandler resourceManager.ResourceAdded, AddressOf OnResourceAdded
            AddHandler resourceManager.ResourceRemoved, AddressOf OnResourceRemoved
        End Sub

        Private Sub UnregisterResourceManagerEventHandlers(resourceManager As ResourceManager)
            RemoveHandler resourceManager.ResourceAdded, AddressOf OnResourceAdded
            RemoveHandler resourceManager.ResourceRemoved, AddressOf OnResourceRemoved
        End Sub

        Private Sub OnResourceAdded(sender As Object, e As ResourceEventArgs)
            RegisterSnippetCreatedResource(e.Resource)
        End Sub

        Private Sub OnResourceRemoved(sender As Object, e As ResourceEventArgs)
            UnregisterSnippetCreatedResource(e.Resource)
        End Sub

        ''' <summary>
        ''' Duplicate add events do not list the same resource twice.
        ''' </summary>
        Private Sub RegisterSnippetCreatedResource(ByVal resource As ResourceUsageInfo)
            If Not IsSnippetCreatedResource(resource) Then m_SnippetCreatedResources.Add(resource)
        End Sub

        Private Sub UnregisterSnippetCreatedResource(resource As ResourceUsageInfo)
            If IsSnippetCreatedResource(resource) Then m_SnippetCreatedResources.Remove(resource)
        End Sub

        Private Sub ClearSnippetCreatedResources()
            m_SnippetCreatedResources.Clear()
        End Sub

        ''' <summary>
        ''' Public so code running during insertion can tell whether a project resource was added by
        ''' this insertion; the list is cleared before and after each insertion.
        ''' </summary>
        Public Function IsSnippetCreatedResource(resource As ResourceUsageInfo) As Boolean
            Return m_SnippetCreatedResources.Contains(resource)
        End Function
#End Region

    End Class
End Namespace
