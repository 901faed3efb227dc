Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Runtime

Namespace Configuration.IP

    ''' <summary>
    ''' Class with shared members used to support the interaction of the GPL framework with controller specific data.
    ''' </summary>
    Public Class IPControllerSpecificDataHelper

        ''' <summary>
        ''' Entry point for the GPL framework to get the project's controller specific data as a BACnet specific data store.
        ''' </summary>
        ''' <param name="project">Project being processed.</param>
        ''' <param name="dataStore">BACnet specific data store.</param>
        Public Shared Sub GatherProjectControllerSpecificData(ByVal project As Project, ByVal dataStore As IPControllerSpecificDataStore)
            GatherProjectResourcesControllerSpecificData(project, dataStore)
        End Sub

        Private Shared Sub GatherProjectResourcesControllerSpecificData(ByVal project As Project, ByVal dataStore As IPControllerSpecificDataStore)
            For Each resource As IControllerSpecificObjectPropertyProvider In project.ResourceManager.GetResources(Of IControllerSpecificObjectPropertyProvider)(True)
                GatherResourceControllerSpecificData(resource, dataStore)
            Next
        End Sub

        Private Shared Sub GatherResourceControllerSpecificData(ByVal resource As IControllerSpecificObjectPropertyProvider, ByVal dataStore As IPControllerSpecificDataStore)
            Dim props = resource.GetControllerSpecificProperties()

            ' Resources without controller-specific properties get no entry.
            If props.Count <> 0 Then
                ' The entry is keyed by resource type and number, the same pair used to match it
                ' when applying.
                Dim resourceEntry As New IPControllerSpecificDataStoreResourceEntry(resource.ResourceType, CStr(resource.ResourceNumber))

                For Each prop In props
                    Dim propertyPath As String = ObjectPropertyQueryHelper.BuildPropertyQuery(resource, prop, New QueryBuildingOptions())
                    ' Every gathered property needs a non-null value, because ToString is called
                    ' on it directly.
                    Dim propertyValue As String = prop.Value.ToString
                    ' Unlike the apply path, this step requires every gathered property to carry
                    ' the attribute. IsSpecific is stored as a flag, and both kinds of property
                    ' are kept.
                    Dim propertyInfo As ControllerSpecificPropertyAttribute = prop.GetAttribute(Of ControllerSpecificPropertyAttribute)()
                    ' IsSpecific later decides which stored properties are applied back to a
                    ' project.
                    Dim resourceProp As New IPControllerSpecificDataStoreResourceProperty(propertyPath, propertyValue, propertyInfo.IsSpecific)
                    resourceEntry.Properties.Add(resourceProp)
                Next

                dataStore.ResourcesGroup.Entries.Add(resourceEntry)
            End If
        End Sub

        ''' <summary>
        ''' Entry point for the GPL framework to write the controller specific data store to the device.
        ''' </summary>
        ''' <param name="dataStore">Controller specific data store.</param>
        ''' <param name="devicePlatform"><see cref="Platform"/> being used.</param>
        Public Shared Sub WriteControllerSpecificDataToDevice(ByVal dataStore As IPControllerSpecificDataStore, ByVal devicePlatform As Platform)
            Dim writer As New IPControllerSpecificDataStoreWriter(dataStore)
            ' The platform must be an IPPlatform. CType throws InvalidCastException for any other
            ' type.
            writer.WriteToDevice(CType(devicePlatform, IPPlatform))
        End Sub

        ''' <summary>
        ''' Entry point for the GPL framework to apply a BACnet specific data store to the project.
        ''' </summary>
        ''' <param name="project">Project to be processed.</param>
        ''' <param name="dataStore"><see cref="IPControllerSpecificDataStore"/> to be applied.</param>
        Public Shared Sub ApplyControllerSpecificDataToProject(ByVal project As Project, ByVal dataStore As IPControllerSpecificDataStore)
            ' Make sure that the data store holds data
            If dataStore.Groups.Count = 0 Then Return
            ' Only apply to projects with a device platform
            If project.DevicePlatform Is Nothing Then Return
            ' Only apply project specific data to corresponding project
            If Not String.Equals(project.Identifier, dataStore.ProjectIdentifier, StringComparison.InvariantCultureIgnoreCase) Then Return

            ApplyControllerSpecificDataToProjectResources(project, dataStore)
        End Sub

        Private Shared Sub ApplyControllerSpecificDataToProjectResources(ByVal project As Project, ByVal dataStore As IPControllerSpecificDataStore)
            ' An empty resource group has nothing to match, so the resources are not walked.
            If dataStore.ResourcesGroup.Entries.Count = 0 Then Return

            For Each resource As IControllerSpecificObjectPropertyProvider In project.ResourceManager.GetResources(Of IControllerSpecificObjectPropertyProvider)(True)
                ApplyControllerSpecificDataToResource(resource, dataStore)
            Next
        End Sub

        Private Shared Sub ApplyControllerSpecificDataToResource(ByVal resource As IControllerSpecificObjectPropertyProvider, ByVal dataStore As IPControllerSpecificDataStore)
            Dim resourceProps As New Dictionary(Of ObjectProperty, ControllerSpecificPropertyAttribute)

            ' Find specific properties to be applied
            For Each prop In resource.GetControllerSpecificProperties
                Dim propInfo As ControllerSpecificPropertyAttribute = prop.GetAttribute(Of ControllerSpecificPropertyAttribute)()
                ' Properties without the attribute, or not marked IsSpecific, are never applied. A
                ' property listed twice makes Dictionary.Add throw.
                If propInfo IsNot Nothing AndAlso propInfo.IsSpecific Then resourceProps.Add(prop, propInfo)
            Next

            If resourceProps.Count <> 0 Then
                Dim resourceType As String = resource.ResourceType
                Dim resourceNumber As Integer = resource.ResourceNumber
                ' The type is compared ordinally and case-sensitively, while paths below are
                ' compared ignoring case. Only the first entry with this type and number is used.
                Dim entry As IPControllerSpecificDataStoreResourceEntry = dataStore.ResourcesGroup.Entries.FirstOrDefault(Function(e) e.ResourceNumber = resourceNumber AndAlso String.Equals(e.ResourceType, resourceType))
                If entry IsNot Nothing Then
                    For Each resourceProp In resourceProps
                        Dim propertyPath As String = ObjectPropertyQueryHelper.BuildPropertyQuery(resource, resourceProp.Key, New QueryBuildingOptions())
                        Dim storePropValue As IPControllerSpecificDataStoreResourceProperty = entry.Properties.FirstOrDefault(Function(p) String.Equals(p.Path, propertyPath, StringComparison.OrdinalIgnoreCase))
                        If storePropValue IsNot Nothing Then
                            ' A failure on one property is logged, and the remaining properties
                            ' are still applied.
                            Try
                                resourceProp.Value.ApplyValue(resourceProp.Key, storePropValue.Value)
                            Catch ex As Exception
                                ' Logging casts the provider to ResourceUsageInfo, so every
                                ' provider must also be one.
                                ErrorManager.LogError(ex, String.Format("Controller Specific '{0}' can't be set to '{1}' for '{2}' due to the following error: ", resourceProp.Key.DisplayName, storePropValue.Value, DirectCast(resource, ResourceUsageInfo).Name))
                            End Try
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Used to update the the corresponding data store object for attributes and properties changes in the GPL framework.
        ''' </summary>
        ''' <param name="dataStore"><see cref="IPControllerSpecificDataStore"/> to be updated.</param>
        ''' <param name="project"><see cref="Project"/> from which update the data store.</param>
        Public Shared Sub UpdateControllerSpecificDataStoreFromProject(ByVal dataStore As IPControllerSpecificDataStore, ByVal project As Project)
            For Each resourceEntry As IPControllerSpecificDataStoreResourceEntry In dataStore.ResourcesGroup.Entries
                ' Store numbers are one-based and resource indices zero-based, so an entry
                ' numbered 3 matches the resource with Index 2. The device name is compared
                ' ignoring case.
                Dim resource As AdvancedConfigurableResource = project.ResourceManager.UsedResources.OfType(Of AdvancedConfigurableResource)().FirstOrDefault(Function(r) String.Equals(r.GetDeviceResourceName, resourceEntry.ResourceType, StringComparison.OrdinalIgnoreCase) AndAlso r.Index = resourceEntry.ResourceNumber - 1)
                If resource IsNot Nothing Then UpdateControllerSpecificDataStoreResourceEntryFromResource(resourceEntry, resource)
            Next
        End Sub

        Private Shared Sub UpdateControllerSpecificDataStoreResourceEntryFromResource(ByVal resourceEntry As IPControllerSpecificDataStoreResourceEntry, ByVal resource As AdvancedConfigurableResource)
            For Each entryProp In resourceEntry.Properties
                Dim prop As ObjectProperty = ObjectPropertyQueryHelper.TryResolvePropertyFromQuery(resource, entryProp.Path)
                ' Only properties already in the entry are refreshed. None are added, and a path
                ' that does not resolve keeps its old value.
                If prop IsNot Nothing Then entryProp.Value = CStr(prop.Value)
            Next
        End Sub

    End Class

End Namespace
