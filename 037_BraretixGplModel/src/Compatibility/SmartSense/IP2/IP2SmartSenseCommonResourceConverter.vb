' Converts a SmartSense common resource between its IP and IP2 forms through a single entry point.
' ConvertResourceTo picks the direction from the source's runtime type and the requested target
' type. ConvertFromIP builds an inactive IP2 resource at the same index and copies enumerations,
' values, group definitions, custom images and custom actions, in that order. Each item is copied
' with its property validators switched off and turned back on afterwards. A failed copy is
' logged, and the partly filled item stays in the new resource.
Imports System.Collections.Generic
Imports System.Linq
Imports System
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.SmartSense.IP2

    Public Class IP2SmartSenseCommonResourceConverter
        Implements IResourceConverter

        ''' <summary>
        ''' Select Case True runs the first Case whose condition holds. The target test uses
        ''' IsAssignableFrom, so the requested type may be the named resource class or any class
        ''' derived from it.
        ''' </summary>
        Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            Dim result As AdvancedConfigurableResource = Nothing
            Select Case True
                Case TypeOf fromResource Is IP2SmartSenseCommonResource AndAlso GetType(SmartSenseCommonResource).IsAssignableFrom(toResourceType)
                    result = ConvertToIP(fromResource, project, platform)
                Case TypeOf fromResource Is SmartSenseCommonResource AndAlso GetType(IP2SmartSenseCommonResource).IsAssignableFrom(toResourceType)
                    result = ConvertFromIP(fromResource, project, platform)
                ' Any other pairing of source and target throws, with both full type names in the
                ' message.
                Case Else
                    Throw New Exception($"Unsupported conversion from {fromResource.[GetType]().FullName} to {toResourceType.FullName}")
            End Select

            Return result
        End Function

        Private Function ConvertToIP(fromResource As AdvancedConfigurableResource, project As Project, platform As Platform) As AdvancedConfigurableResource
            Throw New NotImplementedException()
        End Function

        Private Function ConvertFromIP(fromResource As AdvancedConfigurableResource, project As Project, platform As Platform) As AdvancedConfigurableResource
            Dim oldResource As SmartSenseCommonResource = DirectCast(fromResource, SmartSenseCommonResource)
            ' The new resource is created inactive at the source's Index, so the converted
            ' resource keeps the same slot.
            Dim newResource As IP2SmartSenseCommonResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IP2SmartSenseCommonResource), fromResource.Index), IP2SmartSenseCommonResource)

            ' Enumerations that SmartSenseEnumerationManager reports as system enumerations are
            ' not carried over. Each of the others is added to the new manager by its FullKey
            ' only.
            For Each enumeration As SmartSenseEnumeration In oldResource.EnumerationManager.Enumerations.ToList()
                If Not SmartSenseEnumerationManager.IsSystemEnumeration(enumeration) Then
                    newResource.EnumerationManager.AddEnumeration(enumeration.FullKey)
                End If
            Next

            ' Values marked IsStaticInternal are skipped. Every other value is recreated with the
            ' same type, category, data source type and index, so index-based references copied
            ' later, such as an action's value holder, can find the matching value in the new
            ' resource.
            For Each oldvalue As SmartSenseValue In oldResource.ValueManager.Values.ToList()
                If Not oldvalue.IsStaticInternal Then
                    Dim newValue As SmartSenseValue = newResource.ValueManager.CreateValue(oldvalue.Type, oldvalue.Category.Value, oldvalue.DataSourceType.Value, oldvalue.Index)
                    ' The name is set before the Try, so the new value keeps it even when CopyTo
                    ' throws.
                    newValue.Name.Value = oldvalue.Name.Value
                    Try
                        newValue.PropertyValidatorsEnabled = False
                        oldvalue.CopyTo(newValue)

                        ' For values fed by another resource, the stored resource type name goes
                        ' through the platform's surrogate lookup. When a surrogate type is found,
                        ' its full name replaces the stored one; otherwise the stored name is set
                        ' again as it is.
                        If newValue.DataSourceType.Value = SmartSenseValueDataSourceType.Resource Then
                            Dim dataSource As SmartSenseValueDataSourceResource = CType(newValue.DataSource.Value, SmartSenseValueDataSourceResource)
                            Dim resourceTypeSurrogate As Type = Platforms.Platform.ResolveInheritedTypeSurrogate(platform, dataSource.ResourceTypeFullName)
                            If resourceTypeSurrogate IsNot Nothing Then
                                dataSource.SetResourceTypeFullName(resourceTypeSurrogate.FullName)
                            Else
                                dataSource.SetResourceTypeFullName(dataSource.ResourceTypeFullName)
                            End If
                        End If
                    Catch ex As Exception
                        ' A failure is logged at Info level on the PlatformTraceSource logger and
                        ' the loop continues. The value already created stays in the new resource.
                        NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Failed to copy {oldvalue.Name.Value} configuration: {ex.Message}")
                    Finally
                        ' Validation is restored whether or not the copy threw.
                        newValue.PropertyValidatorsEnabled = True
                    End Try
                End If
            Next

            For Each groupDefinition As SmartSenseGroupDefinition In oldResource.GroupDefinitionManager.GroupDefinitions.ToList()
                ' The source definition's runtime type is passed, so the new definition has the
                ' same concrete class and the same index.
                Dim newDefinition As SmartSenseGroupDefinition = newResource.GroupDefinitionManager.CreateGroupDefinition(groupDefinition.[GetType](), groupDefinition.Index)
                Try
                    newDefinition.PropertyValidatorsEnabled = False
                    groupDefinition.CopyTo(newDefinition)
                Catch ex As Exception
                    NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Failed to copy {groupDefinition.Name.Value} configuration: {ex.Message}")
                Finally
                    newDefinition.PropertyValidatorsEnabled = True
                End Try
            Next

            For Each oldImage As SmartSenseCustomImage In oldResource.CustomImageManager.CustomImages.ToList()
                ' Custom images follow the same pattern, each created at the source image's index.
                Dim newImage As SmartSenseCustomImage = newResource.CustomImageManager.CreateCustomImage(oldImage.Index)
                Try
                    newImage.PropertyValidatorsEnabled = False
                    oldImage.CopyTo(newImage)
                Catch ex As Exception
                    NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Failed to copy {oldImage.Name.Value} configuration: {ex.Message}")
                Finally
                    newImage.PropertyValidatorsEnabled = True
                End Try
            Next

            For Each oldAction As SmartSenseCustomAction In oldResource.CustomActionManager.CustomActions.ToList()
                ' The action gets the source ActionId and a fixed initial name. That name is
                ' replaced by the source name only if CopyTo finishes without throwing.
                Dim newAction As SmartSenseCustomAction = newResource.CustomActionManager.CreateCustomAction(oldAction.ActionId, "Custom Action")
                ' This is the index of the value created together with the new action, recorded
                ' before the copy can change the holder.
                Dim newIndex As Integer = CType(newAction.ActionValue.Value, SmartSenseValueHolder).ValueIndex.Value
                Try
                    newAction.PropertyValidatorsEnabled = False
                    oldAction.CopyTo(newAction)
                    newAction.Name.Value = oldAction.Name.Value
                Catch ex As Exception
                    NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Failed to copy {oldAction.Name.Value} configuration: {ex.Message}")
                Finally
                    ' If the copy pointed the action's value holder at another index, the value
                    ' made for the new action is no longer used by it and is removed. Example: the
                    ' new action starts at value index 7 and the copy sets it to 3, so value 7 is
                    ' removed. If the copy threw before changing it, both are 7 and nothing is
                    ' removed.
                    If newIndex <> CType(newAction.ActionValue.Value, SmartSenseValueHolder).ValueIndex.Value Then
                        newResource.ValueManager.RemoveValue(newIndex)
                    End If
                    newAction.PropertyValidatorsEnabled = True
                End Try
            Next

            Return newResource
        End Function
    End Class
End Namespace
