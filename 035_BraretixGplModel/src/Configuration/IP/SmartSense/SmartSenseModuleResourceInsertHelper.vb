' Inserts a SmartSense module resource into a project and merges the configuration it points to
' into the project's shared SmartSense common resource. InsertModule is the entry point: it
' suspends configuration compilation, resets the per-insertion state and snapshots the common
' resource, then runs PerformModuleInsertion and cleans up in Finally. PerformModuleInsertion
' creates the inactive module at the requested index and then either reuses a project
' configuration with the same CRC or copies the configuration into a new or empty one. Before any
' copy, the custom enumerations, custom actions, values, group definitions and custom images the
' configuration uses are matched to project objects by name or CRC, or created, and each
' source-to-project pair is recorded in a dictionary. After the copy, every reference holder in
' the project configuration is rewritten from those dictionaries, so they must be filled first and
' cleared between insertions.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.InfoApp
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
    Public Class SmartSenseModuleResourceInsertHelper

#Region "Fields and Properties"

        ''' <summary>
        ''' Supplies the placeholder whose enumerations serve as custom enumeration templates, and
        ''' receives enumeration registrations and port-format updates during the insert.
        ''' </summary>
        Private m_PlaceHolderInsertHelper As CodeLibrary.CodeSnippetPlaceHolderInsertHelper
        ''' <summary>
        ''' Project whose ResourceManager is used to find, create and delete module and
        ''' configuration resources.
        ''' </summary>
        Private m_Project As Project
        ''' <summary>
        ''' Created once per helper and reused by every insertion; it records the common-resource
        ''' state and each object this class creates, and answers the presence checks used when
        ''' remapping value holders.
        ''' </summary>
        Private m_CommonResourceStateSnapshot As SmartSenseCommonResourceStateSnapshotHelper = New SmartSenseCommonResourceStateSnapshotHelper()
        ''' <summary>
        ''' Maps a template enumeration's FullKey to the project enumeration it resolved to;
        ''' InsertValue reads it to repoint enumeration values.
        ''' </summary>
        Private m_CustomEnumerationMatches As Dictionary(Of String, Enumeration) = New Dictionary(Of String, Enumeration)()
        ''' <summary>
        ''' Source value to project value, whether reused or newly created; value holders are
        ''' remapped by the source value's Index.
        ''' </summary>
        Private m_ValueMatches As Dictionary(Of SmartSenseValue, SmartSenseValue) = New Dictionary(Of SmartSenseValue, SmartSenseValue)()
        ''' <summary>
        ''' The same kind of source-to-project map for group definitions, custom images and custom
        ''' actions; they are cleared only by InitializeCommonResourceState.
        ''' </summary>
        Private m_GroupDefinitionMatches As Dictionary(Of SmartSenseGroupDefinition, SmartSenseGroupDefinition) = New Dictionary(Of SmartSenseGroupDefinition, SmartSenseGroupDefinition)()
        Private m_CustomImageMatches As Dictionary(Of SmartSenseCustomImage, SmartSenseCustomImage) = New Dictionary(Of SmartSenseCustomImage, SmartSenseCustomImage)()
        Private m_CustomActionMatches As Dictionary(Of SmartSenseCustomAction, SmartSenseCustomAction) = New Dictionary(Of SmartSenseCustomAction, SmartSenseCustomAction)()
        ''' <summary>
        ''' Exposed so the enumeration step can reach the placeholder and register templates in the
        ''' temporary project.
        ''' </summary>
        Public ReadOnly Property PlaceHolderInsertHelper() As CodeLibrary.CodeSnippetPlaceHolderInsertHelper
            Get
                Return m_PlaceHolderInsertHelper
            End Get
        End Property
#End Region

#Region "Constructor"

        ''' <summary>
        ''' Stores both arguments as given; neither is checked for Nothing.
        ''' </summary>
        Public Sub New(placeHolderInsertHelper As CodeLibrary.CodeSnippetPlaceHolderInsertHelper, project As Project)
            m_PlaceHolderInsertHelper = placeHolderInsertHelper
            m_Project = project
        End Sub
#End Region

#Region "Insert"

        Private Function HasInternalModule(commonResource As SmartSenseCommonResource) As Boolean
            ' Any Nothing along the chain (platform not an IPPlatform, no device template, no
            ' module component) ends up as False below.
            Dim iSmartSenseModuleComponent = TryCast(((CType(commonResource, ResourceUsageInfo)).DevicePlatform), IPPlatform)?.DeviceTemplate?.GetComponent(Of ISmartSenseModuleComponent)()
            Return If(iSmartSenseModuleComponent Is Nothing, False, iSmartSenseModuleComponent.HasInternalModule)
        End Function

        Public Function InsertModule(moduleToInsert As SmartSenseModuleResource, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult
            ' Compilation stays suspended for the whole insertion and is resumed in Finally, so an
            ' exception in the insert still resumes it.
            Dim commonResource As SmartSenseCommonResource = SmartSenseCommonResource.GetSmartSenseCommonResource(Me.m_Project.ResourceManager)

            commonResource.ConfigurationCompilationManager.SuspendCompilation()
            Try

                ' Must come before the insertion: it clears match dictionaries left by an earlier
                ' call and takes the snapshot that CleanupCommonResource later works from.
                SaveCommonResourceState(commonResource)

                Return PerformModuleInsertion(moduleToInsert, preferredIndex, overrideConfiguration)
            Finally
                ' Runs on success and on failure, after the explicit cleanup
                ' PerformModuleInsertion does after creating the resource.
                m_CommonResourceStateSnapshot.CleanupCommonResource(commonResource)
                commonResource.ConfigurationCompilationManager.ResumeCompilation(False)
            End Try
        End Function

        ''' <summary>
        ''' Returns the created module (possibly Nothing) plus a flag that is True only when the
        ''' module was actually filled; callers outside InsertModule get no compilation suspension
        ''' or state reset.
        ''' </summary>
        Public Function PerformModuleInsertion(moduleToInsert As SmartSenseModuleResource, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult
            Dim insertionDone As Boolean = False
            Dim commonResource As SmartSenseCommonResource = SmartSenseCommonResource.GetSmartSenseCommonResource(Me.m_Project.ResourceManager)

            ' With override on a device that has an internal module, every configuration and
            ' common object is wiped first, so the CRC search below can only find configurations
            ' created during this call.
            If (overrideConfiguration AndAlso HasInternalModule(commonResource)) Then
                CleanUpConfigurations(commonResource)
            End If

            ' Both checks run before the resource is created, so they describe the project as it
            ' was; a non-override insert proceeds only into a free index.
            Dim isResourceIndexFree As Boolean = m_Project.ResourceManager.GetResourceInfo(GetType(SmartSenseModuleResource), preferredIndex) Is Nothing
            Dim isConfigurationResEmpty As Boolean = m_Project.ResourceManager.GetResources(Of SmartSenseConfigurationResource)(True).Count = 0

            Dim result As SmartSenseModuleResource
            Try
                'Create the new inactive resource at the specified position.
                result = m_Project.ResourceManager.CreateInactiveResource(GetType(SmartSenseModuleResource), preferredIndex)
            Finally
                ' Cleanup here runs even if CreateInactiveResource throws.
                m_CommonResourceStateSnapshot.CleanupCommonResource(commonResource)
            End Try
            If (result IsNot Nothing) Then
                ' Example: preferredIndex 3 already holds a module and override is False, so
                ' isResourceIndexFree is False and the created resource is returned unfilled with
                ' False.
                If (overrideConfiguration OrElse isResourceIndexFree) Then
                    Dim configurationResourceToInsert As SmartSenseConfigurationResource = moduleToInsert.GetConfigurationResource()
                    ' A module linked to no configuration (a block dropped on a sheet makes one so) is copied
                    ' alone: it keeps the configuration number it has, as the block it was copied from.
                    If configurationResourceToInsert Is Nothing Then
                        CopyModule(moduleToInsert, result)
                        result.Save()
                        Return New CustomProjectResourceInsertionResult(result, True)
                    End If

                    'Update common elements
                    InsertConfigurationCommonObjects(configurationResourceToInsert, commonResource)

                    'Update configuration resource
                    Dim configurationResource As SmartSenseConfigurationResource = If(isConfigurationResEmpty, result.GetConfigurationResource(), Nothing)
                    ' Only when the project had no configurations before the insert is the new
                    ' module's own configuration resource taken as the target; otherwise the
                    ' target is looked up by CRC, and a new resource is created as the last
                    ' resort.
                    If configurationResource Is Nothing Then

                        ' Example: if the configuration to insert has the same CRC as project
                        ' configuration 2, the module is pointed at configuration 2 and nothing is
                        ' copied, because isConfigurationResEmpty stays False.
                        Dim crc As UInteger = configurationResourceToInsert.ComputeConfigurationCrc()
                        Dim projectSameCrcConfigurationResource As ResourceUsageInfo = m_Project.ResourceManager.GetResources(GetType(SmartSenseConfigurationResource), True).FirstOrDefault(Function(r) DirectCast(r, SmartSenseConfigurationResource).ComputeConfigurationCrc() = crc)

                        If projectSameCrcConfigurationResource IsNot Nothing Then
                            configurationResource = DirectCast(projectSameCrcConfigurationResource, SmartSenseConfigurationResource)
                        End If

                        If configurationResource Is Nothing Then
                            ' A freshly created configuration is empty, so the flag is forced True
                            ' to make the copy below run.
                            configurationResource = m_Project.ResourceManager.CreateNextResource(configurationResourceToInsert.[GetType](), Nothing, String.Empty, True)
                            isConfigurationResEmpty = True
                        End If
                    End If

                    ' Copying happens only into an empty or new configuration; a configuration
                    ' reused by CRC match is left as it is.
                    If isConfigurationResEmpty Then
                        UpdateConfiguration(configurationResourceToInsert, configurationResource)
                        configurationResource.Save()
                    End If

                    ' CopyTo also carries the source module's configuration number, so the
                    ' assignment below must come after it to point the module at the project
                    ' configuration.
                    CopyModule(moduleToInsert, result)
                    result.Configuration.Value = configurationResource.Index
                    result.Save()
                    insertionDone = True
                End If
            End If

            Return (New CustomProjectResourceInsertionResult(result, insertionDone))
        End Function

        Private Sub CopyModule(moduleToInsert As SmartSenseModuleResource, projectModuleResource As SmartSenseModuleResource)
            'Dispose of existing bindings.
            ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(projectModuleResource, True)
            ' Validators are switched off around CopyTo and restored to their earlier state in
            ' Finally, even if the copy throws; every Copy method here follows this pattern.
            Dim enabled As Boolean = projectModuleResource.PropertyValidatorsEnabled
            projectModuleResource.PropertyValidatorsEnabled = False
            Try
                moduleToInsert.CopyTo(projectModuleResource)
            Finally
                projectModuleResource.PropertyValidatorsEnabled = enabled
            End Try
        End Sub

        ''' <summary>
        ''' The copy must come before the reference rewrite, because the rewrite reads holder
        ''' indexes that the copy brought over from the source; holder updates resume in Finally
        ''' even on failure.
        ''' </summary>
        Private Sub UpdateConfiguration(configurationToInsert As SmartSenseConfigurationResource, projectConfigurationResource As SmartSenseConfigurationResource)
            Try
                'Copy the configuration.
                projectConfigurationResource.SuspendReferenceHolderObjectsUpdate()
                CopyConfiguration(configurationToInsert, projectConfigurationResource)

                'Clean up configuration references to insert common items.
                UpdateConfigurationCommonObjectReferences(projectConfigurationResource)
            Finally
                projectConfigurationResource.ResumeReferenceHolderObjectsUpdate()
            End Try
        End Sub

        Private Sub CopyConfiguration(configurationToInsert As SmartSenseConfigurationResource, projectConfigurationResource As SmartSenseConfigurationResource)
            Dim enabled As Boolean = projectConfigurationResource.PropertyValidatorsEnabled
            projectConfigurationResource.PropertyValidatorsEnabled = False
            Try
                configurationToInsert.CopyTo(projectConfigurationResource)
            Finally
                projectConfigurationResource.PropertyValidatorsEnabled = enabled
            End Try
        End Sub

#End Region

#Region "Smart Sense Common Objects"

#Region "Insert Configuration Common Objects"

#Region "Insert"
        ''' <summary>
        ''' Enumerations must be inserted before values, since InsertValue looks up
        ''' m_CustomEnumerationMatches to repoint enumeration values.
        ''' </summary>
        Private Sub InsertConfigurationCommonObjects(configurationToInsert As SmartSenseConfigurationResource, projectCommonResource As SmartSenseCommonResource)
            'Insert the common elements.
            InsertConfigurationCustomEnumerations(configurationToInsert, projectCommonResource)
            InsertConfigurationCustomActions(configurationToInsert, projectCommonResource)
            InsertConfigurationValues(configurationToInsert, projectCommonResource)
            InsertConfigurationGroupDefinitions(configurationToInsert, projectCommonResource)
            InsertConfigurationCustomImages(configurationToInsert, projectCommonResource)
        End Sub
#End Region

#Region "Update"
        ''' <summary>
        ''' Reads the project configuration after CopyConfiguration, when its holders still carry
        ''' source indexes, and replaces them with project indexes from the match dictionaries.
        ''' </summary>
        Private Sub UpdateConfigurationCommonObjectReferences(projectConfigurationResource As SmartSenseConfigurationResource)
            'Clean up configuration references to insert common items.
            UpdateConfigurationCustomActionHolders(projectConfigurationResource)
            UpdateConfigurationGroupDefinitionHolders(projectConfigurationResource)
            UpdateConfigurationValueHolders(projectConfigurationResource)
            UpdateConfigurationCustomImageHolders(projectConfigurationResource)
        End Sub
#End Region

#End Region

#Region "Insert Common Object Types"

#Region "Custom Enumerations"

        Private Sub InsertConfigurationCustomEnumerations(configurationToInsert As SmartSenseConfigurationResource, projectCommonResource As SmartSenseCommonResource)
            Dim holders As List(Of SmartSenseValueHolder) = configurationToInsert.GetValueHolders(True)
            Dim customEnumTemplates As List(Of Enumeration) = New List(Of Enumeration)()
            ' Only non-static enumeration values are considered; holders whose value is Nothing or
            ' not an enumeration value are skipped.
            For Each enumerationValue As SmartSenseEnumerationValue In holders.[Select](Function(holder) holder.GetValue(Of SmartSenseEnumerationValue)()).Where(Function(v) (v IsNot Nothing AndAlso v.IsStatic = False)).ToList()
                Dim enumerationFullKey As String = enumerationValue.Enumeration.Value.EnumerationFullKey.Value
                ' Only keys recognised as custom enumerations are resolved; with no placeholder
                ' helper or placeholder, no template is found, so the lists stay empty.
                If CustomEnumerations.EnumerationHelper.IsCustomEnumeration(enumerationFullKey) Then
                    Dim customEnumTemplate = PlaceHolderInsertHelper?.PlaceHolder?.Enumerations.GetEnumerationFromFullKey(enumerationFullKey)
                    ' Several values using one enumeration add its template only once.
                    If (customEnumTemplate IsNot Nothing AndAlso Not customEnumTemplates.Contains(customEnumTemplate)) Then
                        customEnumTemplates.Add(customEnumTemplate)
                    End If
                End If
            Next

            For Each customEnumTemplate As Enumeration In customEnumTemplates
                ' Matching is by name alone, so an existing project enumeration with the
                ' template's name is reused whatever its contents.
                Dim duplicatedEnumeration As Enumeration = projectCommonResource.ProjectCustomEnumerationManager.Enumerations.GetEnumerationFromName(customEnumTemplate.Name)
                If duplicatedEnumeration Is Nothing Then
                    duplicatedEnumeration = InsertCustomEnumeration(customEnumTemplate, projectCommonResource)
                    'Register the inserted custom enumeration.
                    m_CommonResourceStateSnapshot.AddCustomEnumCreated(duplicatedEnumeration)
                End If
                'Register it in the temporary project to resolve the values when saving the file.
                PlaceHolderInsertHelper.RegisterCustomEnumerationInTemporaryProject(customEnumTemplate)
                ' Dictionary.Add throws if two templates with the same FullKey appear in one
                ' insertion.
                m_CustomEnumerationMatches.Add(customEnumTemplate.FullKey, duplicatedEnumeration)
            Next

            'Update the placeholder
            UpdateProjectCustomEnumerations()
        End Sub

        Private Function InsertCustomEnumeration(customEnumerationToInsert As Enumeration, projectCommonResource As SmartSenseCommonResource) As Enumeration
            ' A clone is added so the project enumeration is a separate instance from the
            ' placeholder's template.
            Dim enumeration As Enumeration = customEnumerationToInsert.Clone()
            projectCommonResource.ProjectCustomEnumerationManager.Enumerations.Add(enumeration)
            Return enumeration
        End Function

        Private Sub UpdateProjectCustomEnumerations()
            ' Each template key is passed with the project enumeration it resolved to.
            For Each customEnum In m_CustomEnumerationMatches
                PlaceHolderInsertHelper.UpdateEnumerationPortsFormat(customEnum.Key, customEnum.Value)
            Next
        End Sub

#End Region

#Region "Values"

        Private Sub InsertConfigurationValues(configurationToInsert As SmartSenseConfigurationResource, projectCommonResource As SmartSenseCommonResource)
            'Get the values to insert.
            Dim holders As List(Of SmartSenseValueHolder) = configurationToInsert.GetValueHolders(True)
            Dim valuesToInsert As HashSet(Of SmartSenseValue) = New HashSet(Of SmartSenseValue)()

            ' The HashSet removes duplicates, so a value used by several holders is handled once.
            For Each value As SmartSenseValue In holders.[Select](Function(holder) holder.GetValue()).Where(Function(v) (v IsNot Nothing AndAlso v.IsStatic = False)).ToList()
                valuesToInsert.Add(value)
            Next

            'Get a mapping of all the values in the project resource, by configuration crc.
            Dim existingValuesCrcMapping As New Dictionary(Of UInteger, SmartSenseValue)()
            ' If two project values share a CRC, the one enumerated last is kept.
            For Each value As SmartSenseValue In projectCommonResource.ValueManager.GetValues(GetType(SmartSenseValue))
                existingValuesCrcMapping(value.ComputeConfigurationCrc()) = value
            Next

            For Each valueToInsert As SmartSenseValue In valuesToInsert
                Dim valueToInsertCrc As UInteger = valueToInsert.ComputeConfigurationCrc()

                Dim alreadyExistingValue As SmartSenseValue = Nothing
                ' Example: two source values with the same CRC and no project value with it; the
                ' first is created and its CRC added to the map, so the second can then resolve to
                ' that new value instead of creating another.
                If Not existingValuesCrcMapping.TryGetValue(valueToInsertCrc, alreadyExistingValue) Then
                    'There is no such value in the project, nor has such a value been added already.
                    'We insert a new one, using the same instance as base for managed instances.
                    alreadyExistingValue = InsertValue(valueToInsert, projectCommonResource)

                    'Register the inserted value.
                    m_CommonResourceStateSnapshot.AddValueCreated(alreadyExistingValue)

                    'Update the crc -> value mapping
                    existingValuesCrcMapping(alreadyExistingValue.ComputeConfigurationCrc()) = alreadyExistingValue
                End If

                'Set the value matches.
                m_ValueMatches.Add(valueToInsert, alreadyExistingValue)
            Next
        End Sub

        Private Function InsertValue(valueToInsert As SmartSenseValue, projectCommonResource As SmartSenseCommonResource) As SmartSenseValue
            ' The new value takes its type, category and data source from the source; CopyTo then
            ' fills in the rest.
            Dim duplicatedValue As SmartSenseValue = projectCommonResource.ValueManager.CreateValue(valueToInsert.[Type], valueToInsert.Category.Value, valueToInsert.DataSourceType.Value)
            CopyValue(valueToInsert, duplicatedValue)
            ' Set after the copy so the unique name replaces the copied one; the name is based on
            ' the source name.
            duplicatedValue.Name.Value = projectCommonResource.ValueManager.GetUniqueValueName(valueToInsert.Name.Value)
            ' Enumeration values are repointed from the template enumeration key to the project
            ' enumeration found or created earlier.
            If TypeOf valueToInsert Is SmartSenseEnumerationValue AndAlso TypeOf duplicatedValue Is SmartSenseEnumerationValue Then
                UpdateEnumerationValue(DirectCast(valueToInsert, SmartSenseEnumerationValue), DirectCast(duplicatedValue, SmartSenseEnumerationValue))
            End If

            duplicatedValue.Save()
            Return duplicatedValue
        End Function

        Private Sub CopyValue(valutToInsert As SmartSenseValue, projectValue As SmartSenseValue)
            Dim enabled As Boolean = projectValue.PropertyValidatorsEnabled
            projectValue.PropertyValidatorsEnabled = False
            Try
                valutToInsert.CopyTo(projectValue)
            Finally
                projectValue.PropertyValidatorsEnabled = enabled
            End Try
        End Sub

        Private Sub UpdateEnumerationValue(valueToInsert As SmartSenseEnumerationValue, projectValue As SmartSenseEnumerationValue)
            Dim enumerationFullKey As String = valueToInsert.Enumeration.Value.EnumerationFullKey.Value
            Dim newEnum As Enumeration = Nothing
            ' Keys with no match, such as built-in enumerations, are left unchanged.
            If m_CustomEnumerationMatches.TryGetValue(enumerationFullKey, newEnum) Then
                projectValue.Enumeration.Value.EnumerationFullKey.Value = newEnum.FullKey
            End If

        End Sub

#End Region

#Region "Value Holders"

        Private Sub UpdateConfigurationValueHolders(projectConfigurationResource As SmartSenseConfigurationResource)
            For Each holder As SmartSenseValueHolder In projectConfigurationResource.GetValueHolders(True)
                ' Example: a holder at 42 is kept as is; a holder at 150 whose source value (Index
                ' 150) matched project value 212 becomes 212; one at 150 with no match becomes -1.
                Dim index As Integer = holder.ReferenceIndexProperty.Value

                'We don't need to check internal values indexes.
                If index >= 0 AndAlso index <= 99 Then
                    Continue For
                End If

                'We check if the holder points to a group definition.
                Dim smartSenseEntity = (CType(holder, IOwnedObject)).FurthestOwner(Of ISmartSenseEntity)()
                ' Select Case True runs the first Case whose type test is True; holders owned by a
                ' group definition or custom action that the snapshot reports as present are
                ' skipped, and all others fall through to the remap.
                Select Case True
                    Case TypeOf smartSenseEntity Is SmartSenseGroupDefinition
                        'The holder is part of a group definition. The indexes of the holder and the group definition should be the same.
                        'If the holder is part of an inserted group definition -> it has already been added. Nothing more to do.
                        If m_CommonResourceStateSnapshot.IsGroupDefinitionPresent(CType(smartSenseEntity, SmartSenseGroupDefinition)) Then
                            Continue For
                        End If
                    Case TypeOf smartSenseEntity Is SmartSenseCustomAction
                        If m_CommonResourceStateSnapshot.IsCustomActionPresent(CType(smartSenseEntity, SmartSenseCustomAction)) Then
                            Continue For
                        End If
                    Case Else
                        'Do nothing.
                End Select

                'Update the reference index.
                Dim newIndex As Integer = -1
                'Find the value that matches.
                For Each matchPair As KeyValuePair(Of SmartSenseValue, SmartSenseValue) In m_ValueMatches
                    ' Linear search by source Index; the first match in dictionary order wins.
                    If matchPair.Key.Index = index Then
                        newIndex = matchPair.Value.Index
                        Exit For
                    End If
                Next

                ' Holders whose index matches no inserted value are set to -1.
                holder.ReferenceIndexProperty.Value = newIndex
            Next
        End Sub

#End Region

#Region "Group Definitions"

        Private Sub InsertConfigurationGroupDefinitions(configurationToInsert As SmartSenseConfigurationResource, projectCommonResource As SmartSenseCommonResource)
            'Get the group definitions to insert.
            Dim holders As List(Of SmartSenseGroupDefinitionHolder) = configurationToInsert.GetGroupDefinitionHolders()
            Dim groupDefinitionsToInsert As HashSet(Of SmartSenseGroupDefinition) = New HashSet(Of SmartSenseGroupDefinition)()
            ' Holders with no group definition are skipped; the HashSet keeps each definition
            ' once.
            For Each groupDefinition As SmartSenseGroupDefinition In holders.[Select](Function(holder) holder.GetGroupDefinition()).Where(Function(gd) gd IsNot Nothing).ToList()
                groupDefinitionsToInsert.Add(groupDefinition)
            Next

            'Get a mapping of all the group definitions in the project resource, by configuration crc.
            Dim existingGroupDefinitionsCrcMapping As Dictionary(Of UInteger, SmartSenseGroupDefinition) = New Dictionary(Of UInteger, SmartSenseGroupDefinition)()
            ' As with values, the last definition enumerated wins on a CRC clash.
            For Each groupDefinition As SmartSenseGroupDefinition In projectCommonResource.GroupDefinitionManager.GroupDefinitions
                existingGroupDefinitionsCrcMapping(groupDefinition.ComputeConfigurationCrc()) = groupDefinition
            Next

            For Each groupDefinitionToInsert As SmartSenseGroupDefinition In groupDefinitionsToInsert
                Dim groupDefinitionToInsertCrc As UInteger = groupDefinitionToInsert.ComputeConfigurationCrc()

                Dim alreadyExistingGroupDefinition As SmartSenseGroupDefinition = Nothing
                ' A definition created earlier in this loop is found here by its CRC, so equal
                ' definitions share one project copy.
                If Not existingGroupDefinitionsCrcMapping.TryGetValue(groupDefinitionToInsertCrc, alreadyExistingGroupDefinition) Then
                    'There is no such group definition in the project, nor has such a group definition been added already.
                    'We insert a new one, using the same instance as base for managed instances.
                    alreadyExistingGroupDefinition = InsertGroupDefinition(groupDefinitionToInsert, projectCommonResource)

                    'Register the inserted group definition.
                    m_CommonResourceStateSnapshot.AddGroupDefinitionCreated(alreadyExistingGroupDefinition)

                    'Update the crc -> group definition mapping
                    existingGroupDefinitionsCrcMapping(alreadyExistingGroupDefinition.ComputeConfigurationCrc()) = alreadyExistingGroupDefinition
                End If

                'Set the group definition matches.
                m_GroupDefinitionMatches.Add(groupDefinitionToInsert, alreadyExistingGroupDefinition)
            Next

        End Sub

        Private Function InsertGroupDefinition(groupDefinitionToInsert As SmartSenseGroupDefinition, projectCommonResource As SmartSenseCommonResource) As SmartSenseGroupDefinition
            ' Created with the runtime type of the source definition so the copy matches it.
            Dim duplicatedGroupDefinition = projectCommonResource.GroupDefinitionManager.CreateGroupDefinition(groupDefinitionToInsert.[GetType]())
            CopyGroupDefinition(groupDefinitionToInsert, duplicatedGroupDefinition)
            ' The new definition is passed as well, presumably so its own name does not count as a
            ' clash.
            duplicatedGroupDefinition.Name.Value = projectCommonResource.GroupDefinitionManager.GetUniqueGroupDefinitionName(groupDefinitionToInsert.[GetType](), groupDefinitionToInsert.Name.Value, duplicatedGroupDefinition)
            duplicatedGroupDefinition.Save()
            Return duplicatedGroupDefinition
        End Function

        Private Sub CopyGroupDefinition(groupDefinitionToInsert As SmartSenseGroupDefinition, projectGroupDefinition As SmartSenseGroupDefinition)
            Dim enabled As Boolean = projectGroupDefinition.PropertyValidatorsEnabled
            projectGroupDefinition.PropertyValidatorsEnabled = False
            Try
                groupDefinitionToInsert.CopyTo(projectGroupDefinition)
            Finally
                projectGroupDefinition.PropertyValidatorsEnabled = enabled
            End Try
        End Sub

        Private Sub UpdateConfigurationGroupDefinitionHolders(projectConfigurationResource As SmartSenseConfigurationResource)
            For Each holder As SmartSenseGroupDefinitionHolder In projectConfigurationResource.GetGroupDefinitionHolders()
                'Update the reference index.
                Dim newIndex As Integer = -1
                'Find the group that matches.
                For Each matchPair As KeyValuePair(Of SmartSenseGroupDefinition, SmartSenseGroupDefinition) In m_GroupDefinitionMatches
                    ' Matching requires both type and index, so a definition of another type with
                    ' the same index is never picked.
                    If matchPair.Key.[GetType]() Is holder.GroupDefinitionType AndAlso matchPair.Key.Index = holder.ReferenceIndexProperty.Value Then
                        newIndex = matchPair.Value.Index
                        Exit For
                    End If
                Next
                ' -1 when no inserted definition matched.
                holder.ReferenceIndexProperty.Value = newIndex
            Next
        End Sub

#End Region

#Region "Custom Images"

        Private Sub InsertConfigurationCustomImages(configurationToInsert As SmartSenseConfigurationResource, projectCommonResource As SmartSenseCommonResource)
            'Get the custom images to insert.
            Dim holders As List(Of SmartSenseCustomImageHolder) = configurationToInsert.GetCustomImageHolders()
            Dim customImagesToInsert As HashSet(Of SmartSenseCustomImage) = New HashSet(Of SmartSenseCustomImage)()
            ' Holders with no image are skipped; each image is kept once.
            For Each customImage As SmartSenseCustomImage In holders.[Select](Function(holder) holder.GetCustomImage()).Where(Function(ci) ci IsNot Nothing).ToList()
                customImagesToInsert.Add(customImage)
            Next

            'Get a mapping of all the custom images in the project resource, by configuration crc.
            Dim existingCustomImagesCrcMapping As Dictionary(Of UInteger, SmartSenseCustomImage) = New Dictionary(Of UInteger, SmartSenseCustomImage)()
            ' Last image enumerated wins on a CRC clash.
            For Each customImage As SmartSenseCustomImage In projectCommonResource.CustomImageManager.CustomImages
                existingCustomImagesCrcMapping(customImage.ComputeConfigurationCrc()) = customImage
            Next

            For Each customImageToInsert As SmartSenseCustomImage In customImagesToInsert
                Dim customImageToInsertCrc As UInteger = customImageToInsert.ComputeConfigurationCrc()

                Dim alreadyExistingCustomImage As SmartSenseCustomImage = Nothing
                ' Images created earlier in this loop are matched again by CRC, so identical
                ' images share one project copy.
                If Not existingCustomImagesCrcMapping.TryGetValue(customImageToInsertCrc, alreadyExistingCustomImage) Then
                    'There is no such custom image in the project, nor has such a custom image been added already.
                    'We insert a new one, using the same instance as base for managed instances.
                    alreadyExistingCustomImage = InsertCustomImage(customImageToInsert, projectCommonResource)

                    'Register the inserted custom image.
                    m_CommonResourceStateSnapshot.AddCustomImageCreated(alreadyExistingCustomImage)

                    'Update the crc -> custom image mapping
                    existingCustomImagesCrcMapping(alreadyExistingCustomImage.ComputeConfigurationCrc()) = alreadyExistingCustomImage
                End If

                'Set the custom image matches, the insert crc is the same as the new crc, as we did not change the configuration.
                m_CustomImageMatches.Add(customImageToInsert, alreadyExistingCustomImage)
            Next

        End Sub

        Private Function InsertCustomImage(customImageToInsert As SmartSenseCustomImage, projectCommonResource As SmartSenseCommonResource) As SmartSenseCustomImage
            Dim duplicatedCustomImage As SmartSenseCustomImage = projectCommonResource.CustomImageManager.CreateCustomImage()
            CopyCustomImage(customImageToInsert, duplicatedCustomImage)
            ' Replaces the copied name with a unique name derived from the source name.
            duplicatedCustomImage.Name.Value = projectCommonResource.CustomImageManager.GetUniqueCustomImageName(customImageToInsert.Name.Value)
            duplicatedCustomImage.Save()
            Return duplicatedCustomImage
        End Function

        Private Sub CopyCustomImage(customImageToInsert As SmartSenseCustomImage, projectCustomImage As SmartSenseCustomImage)
            Dim enabled As Boolean = projectCustomImage.PropertyValidatorsEnabled
            projectCustomImage.PropertyValidatorsEnabled = False
            Try
                customImageToInsert.CopyTo(projectCustomImage)
            Finally
                projectCustomImage.PropertyValidatorsEnabled = enabled
            End Try
        End Sub

        Private Sub UpdateConfigurationCustomImageHolders(projectConfigurationResource As SmartSenseConfigurationResource)
            For Each holder As SmartSenseCustomImageHolder In projectConfigurationResource.GetCustomImageHolders()
                'Update the reference index.
                Dim newIndex As Integer = -1
                'Find the value that matches.
                For Each matchPair As KeyValuePair(Of SmartSenseCustomImage, SmartSenseCustomImage) In m_CustomImageMatches
                    ' Matches by source image Index; the first hit in dictionary order wins, and
                    ' no match leaves -1.
                    If matchPair.Key.Index = holder.ReferenceIndexProperty.Value Then
                        newIndex = matchPair.Value.Index
                        Exit For
                    End If
                Next
                holder.ReferenceIndexProperty.Value = newIndex
            Next

            'Fix potentially empty reference custom image holders.
            For Each holder As SmartSenseCustomImageHolder In projectConfigurationResource.GetCustomImageHolders()
                ' Runs after every holder has been remapped; any image this creates for a holder
                ' is registered with the snapshot like the other created images.
                Dim createdCustomImage As SmartSenseCustomImage = projectConfigurationResource.FixCustomImageHolder(holder)
                If createdCustomImage IsNot Nothing Then
                    m_CommonResourceStateSnapshot.AddCustomImageCreated(createdCustomImage)
                End If
            Next

        End Sub

#End Region

#Region "Custom Actions"

        Private Sub InsertConfigurationCustomActions(configurationToInsert As SmartSenseConfigurationResource, projectCommonResource As SmartSenseCommonResource)
            'Get the custom action to insert.
            Dim holders As List(Of SmartSenseCustomActionHolder) = configurationToInsert.GetCustomActionHolders()
            Dim customActionsToInsert As HashSet(Of SmartSenseCustomAction) = New HashSet(Of SmartSenseCustomAction)()

            ' Holders with no custom action are skipped; each action is kept once.
            For Each customAction As SmartSenseCustomAction In holders.[Select](Function(holder) holder.GetCustomAction()).Where(Function(ca) ca IsNot Nothing).ToList()
                customActionsToInsert.Add(customAction)
            Next

            'Get a mapping of all the custom actions in the project resource, by configuration crc.
            Dim existingCustomActionsCrcMapping As Dictionary(Of UInteger, SmartSenseCustomAction) = New Dictionary(Of UInteger, SmartSenseCustomAction)()
            ' Last action enumerated wins on a CRC clash.
            For Each customAction As SmartSenseCustomAction In projectCommonResource.CustomActionManager.CustomActions
                existingCustomActionsCrcMapping(customAction.ComputeConfigurationCrc()) = customAction
            Next

            For Each customActionToInsert As SmartSenseCustomAction In customActionsToInsert
                Dim customActionToInsertCrc As UInteger = customActionToInsert.ComputeConfigurationCrc()

                Dim alreadyExistingCustomAction As SmartSenseCustomAction = Nothing
                ' Actions created earlier in this loop are matched again by CRC rather than
                ' duplicated.
                If Not existingCustomActionsCrcMapping.TryGetValue(customActionToInsertCrc, alreadyExistingCustomAction) Then
                    'There is no such custom action in the project, nor has such a custom action been added already.
                    'We insert a new one, using the same instance as base for managed instances.
                    alreadyExistingCustomAction = InsertCustomAction(customActionToInsert, projectCommonResource)

                    'Register the inserted custom action.
                    m_CommonResourceStateSnapshot.AddCustomActionCreated(alreadyExistingCustomAction)

                    'Update the crc -> custom action mapping
                    existingCustomActionsCrcMapping(alreadyExistingCustomAction.ComputeConfigurationCrc()) = alreadyExistingCustomAction
                End If

                'Set the custom action matches, the insert crc is the same as the new crc, as we did not change the configuration.
                m_CustomActionMatches.Add(customActionToInsert, alreadyExistingCustomAction)
            Next
        End Sub

        Private Function InsertCustomAction(customActionToInsert As SmartSenseCustomAction, projectCommonResource As SmartSenseCommonResource) As SmartSenseCustomAction
            ' The project action is created with the source name as is; unlike the other object
            ' types, no unique-name call is made here.
            Dim duplicatedCustomAction = projectCommonResource.CustomActionManager.CreateCustomAction(customActionToInsert.Name.Value)
            CopyCustomAction(customActionToInsert, duplicatedCustomAction)
            duplicatedCustomAction.Save()
            Return duplicatedCustomAction
        End Function

        Private Sub CopyCustomAction(customActionToInsert As SmartSenseCustomAction, projectCustomAction As SmartSenseCustomAction)
            Dim enabled As Boolean = projectCustomAction.PropertyValidatorsEnabled
            projectCustomAction.PropertyValidatorsEnabled = False
            Try
                customActionToInsert.CopyTo(projectCustomAction)
            Finally
                projectCustomAction.PropertyValidatorsEnabled = enabled
            End Try
        End Sub

        ''' <summary>
        ''' Action holders refer to ActionId, not Index, so the match and the new value both use
        ''' ActionId; no match gives -1.
        ''' </summary>
        Private Sub UpdateConfigurationCustomActionHolders(projectConfigurationResource As SmartSenseConfigurationResource)
            For Each holder As SmartSenseCustomActionHolder In projectConfigurationResource.GetCustomActionHolders()
                'Update the reference index.
                Dim actionId As Integer = -1
                'Find the value that matches.
                For Each pair As KeyValuePair(Of SmartSenseCustomAction, SmartSenseCustomAction) In m_CustomActionMatches
                    If pair.Key.ActionId = holder.ReferenceIndexProperty.Value Then
                        actionId = pair.Value.ActionId
                        Exit For
                    End If
                Next

                'Disable the property validator to prevent possible validation at this point.
                Dim enabled As Boolean = holder.PropertyValidatorsEnabled
                ' The previous validator state is restored in Finally even if the assignment
                ' throws.
                holder.PropertyValidatorsEnabled = False
                Try
                    holder.ReferenceIndexProperty.Value = actionId
                Finally
                    holder.PropertyValidatorsEnabled = enabled
                End Try

            Next
        End Sub

#End Region

#End Region

#End Region

#Region "State snapshot and cleanup"
        ''' <summary>
        ''' Resets the snapshot and empties every match dictionary, so Add in the insert loops does
        ''' not collide with entries from an earlier insertion and holders are not remapped with
        ''' stale pairs.
        ''' </summary>
        Private Sub InitializeCommonResourceState()
            m_CommonResourceStateSnapshot.InitializeCommonResourceState()
            m_CustomEnumerationMatches.Clear()
            m_ValueMatches.Clear()
            m_GroupDefinitionMatches.Clear()
            m_CustomImageMatches.Clear()
            m_CustomActionMatches.Clear()
        End Sub

        ''' <summary>
        ''' The reset comes first, then the current common-resource state is recorded.
        ''' </summary>
        Private Sub SaveCommonResourceState(resource As SmartSenseCommonResource)
            InitializeCommonResourceState()
            m_CommonResourceStateSnapshot.SaveCommonResourceState(resource)
        End Sub

        ''' <summary>
        ''' Each of these returns a new list copied from the manager's collection, so later changes
        ''' to the collection do not alter it.
        ''' </summary>
        Private Function GetCustomEnumerations(resource As SmartSenseCommonResource) As List(Of Enumeration)
            Return New List(Of Enumeration)(resource.ProjectCustomEnumerationManager.Enumerations)
        End Function

        Private Function GetValues(resource As SmartSenseCommonResource) As List(Of SmartSenseValue)
            Return New List(Of SmartSenseValue)(resource.ValueManager.Values)
        End Function

        Private Function GetGroupDefinitions(resource As SmartSenseCommonResource) As List(Of SmartSenseGroupDefinition)
            Return New List(Of SmartSenseGroupDefinition)(resource.GroupDefinitionManager.GroupDefinitions)
        End Function

        Private Function GetCustomImages(resource As SmartSenseCommonResource) As List(Of SmartSenseCustomImage)
            Return New List(Of SmartSenseCustomImage)(resource.CustomImageManager.CustomImages)
        End Function

        Private Function GetCustomActions(resource As SmartSenseCommonResource) As List(Of SmartSenseCustomAction)
            Return New List(Of SmartSenseCustomAction)(resource.CustomActionManager.CustomActions)
        End Function

        ''' <summary>
        ''' Every module is unlinked from its configuration before the configuration resources are
        ''' deleted, then the common objects are emptied.
        ''' </summary>
        Private Sub CleanUpConfigurations(commonResource As SmartSenseCommonResource)
            For Each resource In CType(commonResource, ResourceUsageInfo).ResourceManager.GetResources(Of SmartSenseModuleResource)(True)
                ' -1 means no configuration.
                resource.Configuration.FastSetValue(-1)
            Next

            For Each resource In (CType(commonResource, ResourceUsageInfo)).ResourceManager.GetResources(Of SmartSenseConfigurationResource)(True)
                resource.Delete()
            Next

            ' The custom actions, group definitions, values and custom images are removed in that
            ' fixed order.
            RemoveAllCustomActions(commonResource)
            RemoveAllGroupDefinitions(commonResource)
            RemoveAllValues(commonResource)
            RemoveAllCustomImages(commonResource)
        End Sub

        Private Sub RemoveAllValues(commonResource As SmartSenseCommonResource)
            ' Only values marked removable by the user are removed; ToList copies the sequence
            ' first so removing does not change the collection while it is being enumerated.
            For Each value In commonResource.ValueManager.Values.Where(Function(v) v.IsRemovableByUser).ToList()
                commonResource.ValueManager.RemoveValue(value)
            Next

            ' The collection is saved only if a removal changed it; the same holds in the three
            ' methods below.
            If commonResource.ValueManager.Values.HasChanged() Then
                commonResource.ValueManager.Values.Save()
            End If
        End Sub

        Private Sub RemoveAllGroupDefinitions(commonResource As SmartSenseCommonResource)
            ' Every group definition is removed; ToList lets removal run while the copy is
            ' enumerated.
            For Each groupDefinition In commonResource.GroupDefinitionManager.GroupDefinitions.ToList()
                commonResource.GroupDefinitionManager.RemoveGroupDefinition(groupDefinition)
            Next

            If commonResource.GroupDefinitionManager.GroupDefinitions.HasChanged() Then
                commonResource.GroupDefinitionManager.GroupDefinitions.Save()
            End If
        End Sub

        Private Sub RemoveAllCustomImages(commonResource As SmartSenseCommonResource)
            ' Every custom image is removed, iterating over a copied list.
            For Each customImage In commonResource.CustomImageManager.CustomImages.ToList()
                commonResource.CustomImageManager.RemoveCustomImage(customImage)
            Next

            If commonResource.CustomImageManager.CustomImages.HasChanged() Then
                commonResource.CustomImageManager.CustomImages.Save()
            End If
        End Sub

        Private Sub RemoveAllCustomActions(commonResource As SmartSenseCommonResource)
            ' Every custom action is removed, iterating over a copied list.
            For Each customAction In commonResource.CustomActionManager.CustomActions.ToList()
                commonResource.CustomActionManager.RemoveCustomAction(customAction)
            Next

            If commonResource.CustomActionManager.CustomActions.HasChanged() Then
                commonResource.CustomActionManager.CustomActions.Save()
            End If
        End Sub

#End Region

    End Class
End Namespace
