' Builds a tree of variable groups that mirrors the property groups of an object property
' container, with one simple variable per bindable property, each carrying a binding rule whose
' path is a query from the top container. CreateVariableGroupFromContainer starts the build.
' CreateVariableGroupsFromPropertyGroups and CreateVariableGroupFromPropertyGroup then call each
' other: properties holding a nested container, and each item of a container collection, feed
' their property groups back into the current group, while leaf properties become variables. The
' browsable, operation-state, value-type and ownership filters decide which properties count, and
' HasBindableProperties applies the same tests to report whether any variable would result.
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Shared.Bindings

Namespace Configuration.Variables
    Public Class BindableVariableGroupCreationHelper
#Region "Shared methods"
        ''' <summary>
        ''' Create a variable group for an <see cref="IObjectPropertyContainer"/>.
        ''' </summary>
        Public Shared Function CreateVariableGroupFromContainer(container As IObjectPropertyContainer, project As Project, name As String) As VariableGroup
            ' A null or empty name falls back to the container's name, with spaces removed and
            ' "NewGroup" used if nothing is left.
            If String.IsNullOrEmpty(name) Then
                name = BindableVariableGroupCreationHelper.GetVariableGroupNameFromContainer(container)
            End If

            ' The root group is always created with binding enabled, and the same group is
            ' returned even when no property group adds anything to it.
            Dim result As New VariableGroup()
            result.Properties("Name").Value = Variable.EnsureVariableNameValidity(name)
            result.Properties("BindingEnabled").Value = True
            Dim propertyGroups = ObjectPropertyContainerHelper.GetPropertyGroups(container)
            Return BindableVariableGroupCreationHelper.CreateVariableGroupsFromPropertyGroups(result, project, propertyGroups, container)
        End Function

        ''' <summary>
        ''' Generates a VariableGroup from a PropertyGroup
        ''' </summary>
        ''' <param name="targetVariableGroup">Must be null when generating templates. (Will be an out parameter for VariableExplorer</param>
        ''' <param name="name">Can be null or empty. Used to optionally override the variable group name.</param>
        ''' <returns>The variable group.</returns>
        Public Shared Function CreateVariableGroupFromPropertyGroup(targetVariableGroup As VariableGroup, project As Project, propertyGroup As PropertyGroup, name As String, topContainer As IObjectPropertyContainer) As VariableGroup
            Dim group As VariableGroup
            Dim options As New QueryBuildingOptions()
            options.RepresentationMode = QueryRepresentation.[Default]

            ' Three cases pick the group to fill. With no name and a target, variables go straight
            ' into the target. With no name and no target, a new group is named from the property
            ' group. With a name, a new group gets that name. Because
            ' CreateVariableGroupsFromPropertyGroups passes propGroup.Name, named property groups
            ' always get their own child group, while unnamed ones merge into the target.
            If String.IsNullOrEmpty(name) Then
                If targetVariableGroup IsNot Nothing Then
                    group = targetVariableGroup
                Else
                    group = New VariableGroup()
                    group.Properties("Name").Value = BindableVariableGroupCreationHelper.GetVariableGroupNameFromPropertyGroup(propertyGroup)
                    group.Properties("BindingEnabled").Value = True
                End If
            Else
                group = New VariableGroup()
                group.Properties("Name").Value = Variable.EnsureVariableNameValidity(name)
                group.Properties("BindingEnabled").Value = True
            End If


            ' Properties holding a nested container are flattened into the current group rather
            ' than into a group of their own. The MergeInParent flag is passed on so that
            ' GetPropertyGroups can fold the nested groups accordingly.
            For Each containerProp In BindableVariableGroupCreationHelper.GetContainerProperties(propertyGroup)
                Dim mergeInParentAttr As MergeInParentAttribute = DirectCast(containerProp.GetAttribute(GetType(MergeInParentAttribute), True), MergeInParentAttribute)
                Dim mergeInParent As Boolean = mergeInParentAttr IsNot Nothing AndAlso mergeInParentAttr.MergeInParent
                Dim containerPropGroups = ObjectPropertyContainerHelper.GetPropertyGroups(containerProp, mergeInParent)
                group = BindableVariableGroupCreationHelper.CreateVariableGroupsFromPropertyGroups(group, project, containerPropGroups, topContainer)
            Next

            ' Each element of a container collection contributes its property groups in turn, so
            ' two elements with same-named property groups produce two sibling groups of that
            ' name.
            For Each containerCollectionProp As ObjectProperty In BindableVariableGroupCreationHelper.GetContainerCollectionProperties(propertyGroup)
                ' Add all elements in the collection as variable group
                For Each propCollectionItem As IObjectPropertyContainer In containerCollectionProp.Value
                    Dim mergeInParentAttr As MergeInParentAttribute = DirectCast(containerCollectionProp.GetAttribute(GetType(MergeInParentAttribute), True), MergeInParentAttribute)
                    Dim mergeInParent As Boolean = mergeInParentAttr IsNot Nothing AndAlso mergeInParentAttr.MergeInParent
                    Dim containerElementPropGroups = ObjectPropertyContainerHelper.GetPropertyGroups(propCollectionItem, mergeInParent)
                    group = BindableVariableGroupCreationHelper.CreateVariableGroupsFromPropertyGroups(group, project, containerElementPropGroups, topContainer)
                Next
            Next

            For Each prop In BindableVariableGroupCreationHelper.GetBindableProperties(propertyGroup)
                If BindableVariableGroupCreationHelper.ShouldGenerateVariableFromProperty(topContainer, prop) Then
                    ' The query is built from topContainer, not from the nested container, so the
                    ' stored path resolves from the root object that CreateBindings later
                    ' receives.
                    Dim query As String = ObjectPropertyQueryHelper.BuildPropertyQuery(topContainer, prop, options)
                    ' With no project or device platform, the resolver stays Nothing and the name
                    ' is derived without aliases.
                    Dim resolver As ObjectTypePropertyNameAliasCollection = Nothing
                    If project IsNot Nothing AndAlso project.DevicePlatform IsNot Nothing Then
                        resolver = project.DevicePlatform.DefaultVariableNameResolver
                    End If
                    Dim varName As String = SimpleVariableCreationHelper.GetVariableNameFromProperty(prop, resolver, topContainer, query, False)
                    Dim newVariable As SimpleVariable = SimpleVariableCreationHelper.CreateVariableFromProperty(prop, project, varName)
                    Dim mergeInParentAttr As MergeInParentAttribute = DirectCast(prop.GetAttribute(GetType(MergeInParentAttribute), True), MergeInParentAttribute)
                    Dim mergeInParent As Boolean = mergeInParentAttr IsNot Nothing AndAlso mergeInParentAttr.MergeInParent
                    ' MergeInParent places the variable directly in the caller's target, skipping
                    ' the group made for this property group, but only when a target exists.
                    Dim parentGroup As VariableGroup = If(mergeInParent AndAlso targetVariableGroup IsNot Nothing, targetVariableGroup, group)
                    parentGroup.ChildNodes.Add(newVariable)
                    'we need to set the binding rule
                    Dim b As VariablePropertyBindingRule = DirectCast(parentGroup.GetVariableBindingRule(newVariable.Name.Value), VariablePropertyBindingRule)
                    If b IsNot Nothing Then
                        b.PropertyPath.Value = query
                    End If
                End If
            Next
            ' When the properties were merged into the target, this is the target itself, and the
            ' caller uses that identity to avoid adding it to itself.
            Return group
        End Function

        Public Shared Function CreateVariableGroupsFromPropertyGroups(targetVariableGroup As VariableGroup, project As Project, propertyGroups As PropertyGroupCollection, topContainer As IObjectPropertyContainer) As VariableGroup
            If propertyGroups IsNot Nothing Then
                For Each propGroup As PropertyGroup In propertyGroups
                    Dim newGroup As VariableGroup = BindableVariableGroupCreationHelper.CreateVariableGroupFromPropertyGroup(targetVariableGroup, project, propGroup, propGroup.Name, topContainer)
                    ' A group is attached only if it is new and non-empty. For example, a property
                    ' group named "Display Settings" with two bindable properties yields a child
                    ' "DisplaySettings" holding two variables. A group with no bindable properties
                    ' is dropped, and an unnamed group returns the target, so nothing is appended.
                    If newGroup IsNot targetVariableGroup AndAlso newGroup.ChildNodes.Count > 0 Then
                        targetVariableGroup.ChildNodes.Add(newGroup)
                    End If
                Next
            End If
            Return targetVariableGroup
        End Function

        ''' <summary>
        ''' Collects only browsable properties whose value is itself a container; these are walked
        ''' recursively rather than turned into variables.
        ''' </summary>
        Public Shared Function GetContainerProperties(propGroup As PropertyGroup) As List(Of ObjectProperty)
            Dim properties As New List(Of ObjectProperty)()
            For Each prop As ObjectProperty In propGroup.Properties
                If BindableVariableGroupCreationHelper.IsPropertyBrowsable(prop) AndAlso BindableVariableGroupCreationHelper.IsPropertyContainer(prop) Then
                    properties.Add(prop)
                End If
            Next
            Return properties
        End Function

        ''' <summary>
        ''' Collects only browsable properties whose value is an ObjectPropertyContainerCollection;
        ''' each element is walked as its own container.
        ''' </summary>
        Public Shared Function GetContainerCollectionProperties(propGroup As PropertyGroup) As List(Of ObjectProperty)
            Dim properties As New List(Of ObjectProperty)()
            For Each prop As ObjectProperty In propGroup.Properties
                If BindableVariableGroupCreationHelper.IsPropertyBrowsable(prop) AndAlso BindableVariableGroupCreationHelper.IsPropertyContainerCollection(prop) Then
                    properties.Add(prop)
                End If
            Next
            Return properties
        End Function

        ''' <summary>
        ''' Filters a list of properties with properties that can be used for binding.
        ''' </summary>
        ''' <param name="properties">List of candidate properties.</param>
        ''' <returns>List of bindable properties.</returns>
        Public Shared Function GetBindableProperties(properties As List(Of ObjectProperty)) As List(Of ObjectProperty)
            Dim bindableProperties As New List(Of ObjectProperty)()

            If properties IsNot Nothing Then
                For Each prop As ObjectProperty In properties
                    ' Container and collection properties are excluded here because the other two
                    ' passes handle them. A leaf must also be browsable, be readable or writable,
                    ' and pass IsPropertyBindable.
                    If Not (IsPropertyContainer(prop) Or IsPropertyContainerCollection(prop)) AndAlso BindableVariableGroupCreationHelper.IsPropertyBrowsable(prop) AndAlso BindableVariableGroupCreationHelper.IsPropertyOperationDisplayable(prop) AndAlso BindableVariableGroupCreationHelper.IsPropertyBindable(prop) Then
                        bindableProperties.Add(prop)
                    End If
                Next
            End If

            Return bindableProperties
        End Function

        ''' <summary>
        ''' Filters a property group with properties that can be used for binding.
        ''' </summary>
        ''' <param name="propGroup">Group to filter.</param>
        ''' <returns>List of bindable properties.</returns>
        Public Shared Function GetBindableProperties(propGroup As PropertyGroup) As List(Of ObjectProperty)
            Dim bindableProperties As List(Of ObjectProperty)
            ' A null group gives an empty list, so callers can iterate the result without a null
            ' check.
            If propGroup Is Nothing Then
                bindableProperties = New List(Of ObjectProperty)()
            Else
                bindableProperties = BindableVariableGroupCreationHelper.GetBindableProperties(propGroup.Properties)
            End If
            Return bindableProperties
        End Function

        ''' <summary>
        ''' Check if a given list of properties possesses at least one bindable property.
        ''' </summary>
        ''' <param name="properties">Candidate properties.</param>
        ''' <returns>True if there are properties to use for binding, false otherwise.</returns>
        Public Shared Function HasBindableProperties(topContainer As IObjectPropertyContainer, properties As List(Of ObjectProperty), recurse As Boolean) As Boolean
            ' A null topContainer always gives False, and properties must not be null. With
            ' recurse, nested containers and collection elements are searched before the current
            ' property's own leaf test, and the first hit returns True.
            If topContainer IsNot Nothing Then
                For Each prop As ObjectProperty In properties
                    If recurse AndAlso BindableVariableGroupCreationHelper.IsPropertyContainer(prop) AndAlso HasBindableProperties(topContainer, prop.Properties.ToList(), recurse) Then
                        Return True
                    End If

                    If recurse AndAlso BindableVariableGroupCreationHelper.IsPropertyContainerCollection(prop) Then
                        For Each container As IObjectPropertyContainer In prop.Value
                            If HasBindableProperties(topContainer, container.Properties.ToList(), recurse) Then
                                Return True
                            End If
                        Next
                    End If


                    If BindableVariableGroupCreationHelper.IsPropertyBrowsable(prop) AndAlso BindableVariableGroupCreationHelper.IsPropertyOperationDisplayable(prop) AndAlso BindableVariableGroupCreationHelper.IsPropertyBindable(prop) Then
                        If BindableVariableGroupCreationHelper.ShouldGenerateVariableFromProperty(topContainer, prop) Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Only child groups are inspected, never the group's own flag or its variables. With
        ''' recurse, a disabled child whose descendant is enabled still makes the result True.
        ''' </summary>
        Public Shared Function HasVariableGroupBindingEnabledChild(variableGroup As VariableGroup, recurse As Boolean) As Boolean
            If variableGroup IsNot Nothing Then
                For Each child As IVariableComponent In variableGroup.ChildNodes
                    If TypeOf child Is VariableGroup Then
                        Dim childGroup As VariableGroup = DirectCast(child, VariableGroup)
                        If childGroup.BindingEnabled.Value OrElse (recurse AndAlso BindableVariableGroupCreationHelper.HasVariableGroupBindingEnabledChild(childGroup, recurse)) Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Gets the name of a variable group generated from a given container.
        ''' </summary>
        ''' <param name="container">Container from wich to generate the group.</param>
        ''' <returns>The resulting variable group name.</returns>
        Public Shared Function GetVariableGroupNameFromContainer(container As IObjectPropertyContainer) As String
            ' Example: " Motor Drive " becomes "MotorDrive". A null container, an empty name or a
            ' name made only of spaces becomes "NewGroup" before the validity pass.
            Dim groupName As String = String.Empty
            If container IsNot Nothing Then
                groupName = container.Name
            End If

            If Not String.IsNullOrEmpty(groupName) Then
                groupName = groupName.Replace(" ", "")
            End If

            If String.IsNullOrEmpty(groupName) Then
                groupName = "NewGroup"
            End If

            Return Variable.EnsureVariableNameValidity(groupName)
        End Function

        ''' <summary>
        ''' Gets the name of a variable group generated from a given property group.
        ''' </summary>
        ''' <param name="propertyGroup">Property group from wich to generate the variable group.</param>
        ''' <returns>The resulting variable group name.</returns>
        Public Shared Function GetVariableGroupNameFromPropertyGroup(propertyGroup As PropertyGroup) As String
            ' Uses the same rules as the container version, applied to the property group's name,
            ' so an unnamed group is called "NewGroup".
            Dim groupName As String = String.Empty
            If propertyGroup IsNot Nothing Then
                groupName = propertyGroup.Name
            End If

            If Not String.IsNullOrEmpty(groupName) Then
                groupName = groupName.Replace(" ", "")
            End If

            If String.IsNullOrEmpty(groupName) Then
                groupName = "NewGroup"
            End If

            Return Variable.EnsureVariableNameValidity(groupName)
        End Function

        ''' <summary>
        ''' Only the top container's own "Name" and "ObjectName" are skipped, case-insensitively, so
        ''' a nested object's Name still yields a variable. Properties not owned under topContainer
        ''' are always rejected.
        ''' </summary>
        Public Shared Function ShouldGenerateVariableFromProperty(topContainer As IObjectPropertyContainer, prop As ObjectProperty) As Boolean
            If prop Is Nothing Then
                Return False
            End If

            If (prop.Owner Is topContainer) AndAlso (prop.Name.Equals("ObjectName", StringComparison.InvariantCultureIgnoreCase) OrElse prop.Name.Equals("Name", StringComparison.InvariantCultureIgnoreCase)) Then
                Return False
            ElseIf Not prop.IsOwnedUnder(topContainer) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' The checks run in order. Properties inside a variable component are refused first, then
        ''' a BindablePropertyAttribute can only veto. Beyond that, only string, Boolean, enum and
        ''' SimpleVariable.NumericTypes values qualify, so an attribute saying Bindable cannot admit
        ''' any other type.
        ''' </summary>
        Public Shared Function IsPropertyBindable(prop As ObjectProperty) As Boolean
            If SimpleVariable.IsVariableComponentDescendant(prop) Then
                Return False
            End If

            Dim bindablePropertyAttr As BindablePropertyAttribute = prop.GetAttribute(Of BindablePropertyAttribute)()
            If bindablePropertyAttr IsNot Nothing AndAlso Not bindablePropertyAttr.Bindable Then
                Return False
            End If

            Select Case True
                Case prop.ValueType Is GetType(String)
                    Return True
                Case prop.ValueType Is GetType(Boolean)
                    Return True
                Case prop.ValueType.IsEnum
                    Return True
                Case SimpleVariable.NumericTypes.Contains(prop.ValueType)
                    Return True
                Case Else
                    Return False
            End Select
        End Function

#Region "private methods"
        ''' <summary>
        ''' A property with no BrowsableAttribute counts as browsable.
        ''' </summary>
        Private Shared Function IsPropertyBrowsable(prop As ObjectProperty) As Boolean
            Dim attr As BrowsableAttribute = DirectCast(prop.GetAttribute(GetType(BrowsableAttribute)), BrowsableAttribute)
            If attr Is Nothing Then
                Return True
            End If
            Return attr.Browsable
        End Function

        ''' <summary>
        ''' A missing OperationalAttribute counts as operational; otherwise the attribute's
        ''' Operational flag decides.
        ''' </summary>
        Private Shared Function IsPropertyOperational(prop As ObjectProperty) As Boolean
            Dim opAttr As OperationalAttribute = DirectCast(prop.GetAttribute(GetType(OperationalAttribute)), OperationalAttribute)
            If opAttr Is Nothing Then
                Return True
            End If
            Return opAttr.Operational
        End Function

        ''' <summary>
        ''' Only the ReadOnly and ReadWrite states are accepted, and any other operation state
        ''' excludes the property. A missing attribute accepts it.
        ''' </summary>
        Private Shared Function IsPropertyOperationDisplayable(prop As ObjectProperty) As Boolean
            Dim opAttr As OperationalAttribute = DirectCast(prop.GetAttribute(GetType(OperationalAttribute)), OperationalAttribute)
            If opAttr Is Nothing Then
                Return True
            End If
            Return opAttr.OperationState = PropertyOperationState.[ReadOnly] OrElse opAttr.OperationState = PropertyOperationState.ReadWrite
        End Function

        ''' <summary>
        ''' A null value is not a container, so such a property is treated as a leaf.
        ''' </summary>
        Private Shared Function IsPropertyContainer(prop As ObjectProperty) As Boolean
            Return TypeOf prop.Value Is IObjectPropertyContainer
        End Function

        Private Shared Function IsPropertyContainerCollection(prop As ObjectProperty) As Boolean
            ' Matches only values whose runtime type is a constructed
            ' ObjectPropertyContainerCollection(Of T). A non-generic subclass fails the
            ' IsGenericType test.
            Return prop.Value IsNot Nothing AndAlso prop.Value.[GetType]().IsGenericType AndAlso prop.Value.[GetType]().GetGenericTypeDefinition() Is GetType(ObjectPropertyContainerCollection(Of ))
        End Function
#End Region

#End Region

    End Class
End Namespace
