' Records which custom enumerations, values, group definitions, custom images and custom actions a
' SmartSense common resource held at one moment, so that objects added afterwards can be removed
' again. The caller takes a snapshot with SaveCommonResourceState or the resource constructor. It
' then registers each object it wants kept through the AddXxxCreated methods and finally calls
' CleanupCommonResource. Cleanup deletes from the live resource every object found in neither the
' snapshot nor the matching created set. It saves the value, group definition, image and action
' collections when they report changes. The per-kind snapshot lists and created sets are shared by
' all these methods, and InitializeCommonResourceState empties both.
Imports Braretix.Gpl.Model.CustomEnumerations
Namespace Configuration.IP.SmartSense
    Public Class SmartSenseCommonResourceStateSnapshotHelper
        ''' <summary>
        ''' Snapshot lists, one per kind of object, filled by SaveCommonResourceState; an object
        ''' found here existed before the snapshot and is never removed by cleanup.
        ''' </summary>
        Private m_CustomEnumerationsBefore As New List(Of Enumeration)
        Private m_ValuesBefore As New List(Of SmartSenseValue)
        Private m_GroupDefinitionsBefore As New List(Of SmartSenseGroupDefinition)
        Private m_CustomImagesBefore As New List(Of SmartSenseCustomImage)
        Private m_CustomActionsBefore As New List(Of SmartSenseCustomAction)

        ''' <summary>
        ''' Objects registered through the AddXxxCreated methods; being HashSets they ignore
        ''' duplicates, so registering the same object twice has no extra effect, and members
        ''' survive cleanup even though they are absent from the snapshot.
        ''' </summary>
        Private m_CustomEnumerationsCreated As New HashSet(Of Enumeration)
        Private m_ValuesCreated As New HashSet(Of SmartSenseValue)
        Private m_GroupDefinitionsCreated As New HashSet(Of SmartSenseGroupDefinition)
        Private m_CustomImagesCreated As New HashSet(Of SmartSenseCustomImage)
        Private m_CustomActionsCreated As New HashSet(Of SmartSenseCustomAction)

        ''' <summary>
        ''' True as soon as any created set holds at least one object; it looks only at the
        ''' registered sets, never at the snapshot.
        ''' </summary>
        Private ReadOnly Property HaveCommonObjectsBeenCreated As Boolean
            Get
                Return m_CustomEnumerationsCreated.Count > 0 OrElse m_ValuesCreated.Count > 0 OrElse m_GroupDefinitionsCreated.Count > 0 OrElse m_CustomImagesCreated.Count > 0 OrElse m_CustomActionsCreated.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Starts with empty snapshot lists and created sets, so a cleanup run before any snapshot
        ''' would treat every unregistered object as new and remove it, subject to the value filter.
        ''' </summary>
        Public Sub New()
            InitializeCommonResourceState()
        End Sub

        ''' <summary>
        ''' Chains to the parameterless constructor so all state is cleared first, then snapshots
        ''' the given resource immediately.
        ''' </summary>
        Public Sub New(resource As SmartSenseCommonResource)
            MyClass.New()
            SaveCommonResourceState(resource)
        End Sub

        ''' <summary>
        ''' Replaces each snapshot list with a fresh copy of the resource's current collection; the
        ''' created sets are left untouched, so objects registered earlier still count as kept after
        ''' a new snapshot.
        ''' </summary>
        Public Sub SaveCommonResourceState(resource As SmartSenseCommonResource)
            m_CustomEnumerationsBefore = GetCustomEnumerations(resource)
            m_ValuesBefore = GetValues(resource)
            m_GroupDefinitionsBefore = GetGroupDefinitions(resource)
            m_CustomImagesBefore = GetCustomImages(resource)
            m_CustomActionsBefore = GetCustomActions(resource)
        End Sub

        ''' <summary>
        ''' Empties both the snapshot lists and the created sets for every kind, returning the
        ''' helper to its freshly constructed state.
        ''' </summary>
        Public Sub InitializeCommonResourceState()
            m_CustomEnumerationsBefore.Clear()
            m_CustomEnumerationsCreated.Clear()

            m_ValuesBefore.Clear()
            m_ValuesCreated.Clear()

            m_GroupDefinitionsBefore.Clear()
            m_GroupDefinitionsCreated.Clear()

            m_CustomImagesBefore.Clear()
            m_CustomImagesCreated.Clear()

            m_CustomActionsBefore.Clear()
            m_CustomActionsCreated.Clear()
        End Sub


#Region "Getters"

        ''' <summary>
        ''' Each getter copies the manager collection into a new List, so later additions to or
        ''' removals from the live collection do not alter the snapshot; the objects themselves are
        ''' shared, not cloned.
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

#End Region

#Region "Add created"

        Public Sub AddCustomEnumCreated(customEnumeration As Enumeration)
            m_CustomEnumerationsCreated.Add(customEnumeration)
        End Sub
        Public Sub AddValueCreated(value As SmartSenseValue)
            m_ValuesCreated.Add(value)
        End Sub
        Public Sub AddGroupDefinitionCreated(groupDefinition As SmartSenseGroupDefinition)
            m_GroupDefinitionsCreated.Add(groupDefinition)
        End Sub
        Public Sub AddCustomImageCreated(customImage As SmartSenseCustomImage)
            m_CustomImagesCreated.Add(customImage)
        End Sub
        Public Sub AddCustomActionCreated(customAction As SmartSenseCustomAction)
            m_CustomActionsCreated.Add(customAction)
        End Sub

#End Region

        ''' <summary>
        ''' Answers from the snapshot only, so an object registered with AddGroupDefinitionCreated
        ''' but absent at snapshot time returns False.
        ''' </summary>
        Public Function IsGroupDefinitionPresent(groupDefinition As SmartSenseGroupDefinition) As Boolean
            Return m_GroupDefinitionsBefore.Contains(groupDefinition)
        End Function

        Public Function IsCustomActionPresent(customAction As SmartSenseCustomAction) As Boolean
            Return m_CustomActionsBefore.Contains(customAction)
        End Function

        ''' <summary>
        ''' Removes every object that neither existed at snapshot time nor was registered as
        ''' created. Example with values: the snapshot holds A and B, the resource now holds A, B, C
        ''' and D, and C was registered. Cleanup then removes only D, and keeps D if it is static or
        ''' not visible to the user.
        ''' </summary>
        Public Sub CleanupCommonResource(commonResource As SmartSenseCommonResource)
            RemoveAutoCreatedCustomActions(commonResource)
            RemoveAutoCreatedGroupDefinitions(commonResource)
            RemoveAutoCreatedValues(commonResource)
            RemoveAutoCreatedCustomImages(commonResource)
            RemoveAutoCreatedCustomEnumerations(commonResource)
        End Sub

        Private Sub RemoveAutoCreatedCustomEnumerations(commonResource As SmartSenseCommonResource)
            ' Iterates over a ToList copy so removing items from the live collection does not
            ' disturb the enumeration; removal here goes straight to the collection instead of
            ' through a manager method.
            For Each existingCustomEnum In commonResource.ProjectCustomEnumerationManager.Enumerations.ToList()
                If Not m_CustomEnumerationsCreated.Contains(existingCustomEnum) AndAlso
                    Not m_CustomEnumerationsBefore.Contains(existingCustomEnum) Then

                    commonResource.ProjectCustomEnumerationManager.Enumerations.Remove(existingCustomEnum)
                End If
            Next
        End Sub
        Private Sub RemoveAutoCreatedValues(commonResource As SmartSenseCommonResource)
            For Each existingValue In commonResource.ValueManager.Values.ToList()
                ' A value is removed only when it is unregistered, absent from the snapshot, not
                ' static and visible to the user, so static and internal values always stay.
                If Not m_ValuesCreated.Contains(existingValue) AndAlso
                    Not m_ValuesBefore.Contains(existingValue) AndAlso
                    Not existingValue.IsStatic AndAlso
                    existingValue.IsVisibleToUser Then 'Don't remove internal or static values. 
                    commonResource.ValueManager.RemoveValue(existingValue)
                End If
            Next

            ' Saves only if a removal changed the collection, so a pass that removes nothing does
            ' not trigger a save.
            If commonResource.ValueManager.Values.HasChanged Then
                commonResource.ValueManager.Values.Save()
            End If
        End Sub
        Private Sub RemoveAutoCreatedGroupDefinitions(commonResource As SmartSenseCommonResource)
            ' Same rule as the other passes: keep anything in the snapshot or the created set,
            ' remove the rest through the manager, then save if the collection changed.
            For Each existingGroupDefinition In commonResource.GroupDefinitionManager.GroupDefinitions.ToList()
                If Not m_GroupDefinitionsCreated.Contains(existingGroupDefinition) AndAlso
                    Not m_GroupDefinitionsBefore.Contains(existingGroupDefinition) Then

                    commonResource.GroupDefinitionManager.RemoveGroupDefinition(existingGroupDefinition)
                End If
            Next

            If commonResource.GroupDefinitionManager.GroupDefinitions.HasChanged() Then
                commonResource.GroupDefinitionManager.GroupDefinitions.Save()
            End If
        End Sub
        Private Sub RemoveAutoCreatedCustomImages(commonResource As SmartSenseCommonResource)
            ' Copy via ToList for the same reason as above, since RemoveCustomImage changes the
            ' live collection during the loop.
            For Each existingCustomImage In commonResource.CustomImageManager.CustomImages.ToList()
                If Not m_CustomImagesCreated.Contains(existingCustomImage) AndAlso
                    Not m_CustomImagesBefore.Contains(existingCustomImage) Then

                    commonResource.CustomImageManager.RemoveCustomImage(existingCustomImage)
                End If
            Next

            If commonResource.CustomImageManager.CustomImages.HasChanged Then
                commonResource.CustomImageManager.CustomImages.Save()
            End If
        End Sub

        Private Sub RemoveAutoCreatedCustomActions(commonResource As SmartSenseCommonResource)
            ' Custom actions are the first kind cleaned up by CleanupCommonResource, before group
            ' definitions, values, images and enumerations.
            For Each existingCustomAction In commonResource.CustomActionManager.CustomActions.ToList()
                If Not m_CustomActionsCreated.Contains(existingCustomAction) AndAlso
                    Not m_CustomActionsBefore.Contains(existingCustomAction) Then

                    commonResource.CustomActionManager.RemoveCustomAction(existingCustomAction)
                End If
            Next

            If commonResource.CustomActionManager.CustomActions.HasChanged Then
                commonResource.CustomActionManager.CustomActions.Save()
            End If
        End Sub
    End Class
End Namespace
