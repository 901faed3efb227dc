' Turns the binding rules stored on variable groups into live bindings. Each variable's rule holds
' semicolon-separated property paths, which are resolved against a container, and the project's
' BindingManager then binds the variable to every resolved property. HasOutgoingBindingsChild
' reports whether any variable under a group is already bound, and both walks descend into child
' groups only when asked.
Imports Braretix.Shared.Properties
Imports System.Linq
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Queries


Namespace Configuration.Variables
    ''' <summary>
    ''' Helper methods to create bindings for VariableGroup based on binding rules
    ''' </summary>
    Public Class VariableGroupBindingHelper
        ''' <summary>
        ''' A direct child variable that IsBound returns True at once. Child groups are searched
        ''' only when recurse is set.
        ''' </summary>
        Public Shared Function HasOutgoingBindingsChild(variableGroup As VariableGroup, recurse As Boolean) As Boolean
            If variableGroup IsNot Nothing Then
                For Each child As IVariableComponent In variableGroup.ChildNodes
                    If TypeOf child Is VariableGroup Then
                        If recurse Then
                            If HasOutgoingBindingsChild(DirectCast(child, VariableGroup), recurse) Then
                                Return True
                            End If
                        End If
                    End If
                    If TypeOf child Is Variable Then
                        Dim childVariable As Variable = DirectCast(child, Variable)
                        If childVariable.IsBound Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        End Function


        ''' <summary>
        ''' Create binding for a group. Will use binding rules defined for the group.
        ''' </summary>
        ''' <param name="recursive">Should we search for child groups?</param>
        Public Shared Sub CreateBindings(project As Project, variableGroup As VariableGroup, container As IObjectPropertyContainer, creationOptions As BindingCreationOptions, recursive As Boolean)
            ' Passing Nothing for properties means no property filter, so every resolvable path is
            ' bound, subject to the creation options.
            VariableGroupBindingHelper.CreateBindings(project, variableGroup, container, Nothing, creationOptions, recursive)
        End Sub

        ''' <summary>
        ''' Create binding for a group. Will use binding rules defined for the group.
        ''' </summary>
        ''' <param name="properties">Optional list of properties. If provided, will only generate bindings to these properties. Will override other creation options.</param>
        ''' <param name="recursive">Should we search for child groups?</param>
        Public Shared Sub CreateBindings(project As Project, variableGroup As VariableGroup, container As IObjectPropertyContainer, properties As List(Of ObjectProperty), creationOptions As BindingCreationOptions, recursive As Boolean)
            ' Nothing happens when the project, its BindingManager, the group or the container is
            ' missing, or when the group has binding disabled. Because this test runs at every
            ' level, a disabled subgroup skips its whole subtree, even if deeper groups are
            ' enabled.
            If project IsNot Nothing AndAlso project.BindingManager IsNot Nothing AndAlso variableGroup IsNot Nothing AndAlso variableGroup.BindingEnabled.Value AndAlso container IsNot Nothing Then
                For Each child As IVariableComponent In variableGroup.ChildNodes
                    If TypeOf child Is VariableGroup Then
                        If recursive Then
                            VariableGroupBindingHelper.CreateBindings(project, DirectCast(child, VariableGroup), container, properties, creationOptions, recursive)
                        End If
                    ElseIf TypeOf child Is Variable Then
                        ' The rule is looked up on the group that directly contains the variable,
                        ' keyed by the variable's name.
                        Dim rule As VariablePropertyBindingRule = DirectCast(variableGroup.GetVariableBindingRule(DirectCast(child, Variable).Name.Value), VariablePropertyBindingRule)
                        If rule IsNot Nothing Then
                            ' A value such as "p1; p2;" yields two paths, "p1" and "p2" after
                            ' trimming, and empty entries are dropped.
                            Dim propertyPaths As String() = rule.PropertyPath.Value.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                            For Each propertyPath As String In propertyPaths
                                ' Paths that do not resolve against this container are skipped
                                ' silently.
                                Dim prop As ObjectProperty = ObjectPropertyQueryHelper.TryResolvePropertyFromQuery(container, propertyPath.Trim())
                                If prop IsNot Nothing Then
                                    ' A property that already has an incoming binding is left
                                    ' alone unless ForceBinding is set.
                                    If Not prop.HasIncomingBinding OrElse creationOptions.ForceBinding Then
                                        If properties Is Nothing OrElse (properties IsNot Nothing AndAlso properties.Contains(prop)) Then
                                            ' When a property list is given, only properties in it
                                            ' are bound.
                                            project.BindingManager.CreateBinding(DirectCast(child, IBindingSource), prop, creationOptions)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        End Sub


    End Class
End Namespace
