' Turns a model object into a query string by tracing a path from the root data source down to it
' and emitting one query scheme part per hop. BuildSchemeableObjectPath recurses upward from
' properties and view models to their owning resource or variable. That owner must hang directly
' off a root that is a resource or variable container, and any break in the chain yields an empty
' path. CanBuildObjectQuery only checks that path, while BuildObjectQuery walks consecutive pairs
' of it, gets the matching registered scheme for each pair through BuildQuerySchemeInfo and
' formats the parts as one complex scheme.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries

Namespace Queries
    Public Class ProjectQueryBuilder
        Implements IQueryBuilder

        ''' <summary>
        ''' A non-empty path always holds at least two entries (the root plus the target), so true
        ''' here means BuildObjectQuery will add at least one scheme part.
        ''' </summary>
        Public Function CanBuildObjectQuery(ByVal manager As QueryManager, ByVal dataSource As Object, ByVal targetObject As Object) As Boolean Implements IQueryBuilder.CanBuildObjectQuery
            'execute direct verif to avoid long recursivity
            Dim path = BuildSchemeableObjectPath(dataSource, targetObject)

            Return (path.Count <> 0)
        End Function

        Public Function BuildObjectQuery(ByVal manager As QueryManager, ByVal dataSource As Object, ByVal targetObject As Object, ByVal options As QueryBuildingOptions) As String Implements IQueryBuilder.BuildObjectQuery
            'solve path from project to object
            Dim path = BuildSchemeableObjectPath(dataSource, targetObject)

            'create complex query scheme
            Dim scheme As New ComplexQuerySchemeInfo
            ' Each hop pairs an element with its predecessor as data source, and path(0), the
            ' root, never becomes a part itself. Example: [root, resource R, property P] gives i=1
            ' (root to R, Resource scheme) and i=2 (R to P, Property scheme).
            For i = 1 To path.Count - 1
                Dim nextDataSource = path(i - 1)
                Dim nextTargetObject = path(i)

                'add queryscheme info according to path info
                Select Case True
                    Case TypeOf nextTargetObject Is ResourceUsageInfo
                        scheme.SchemeParts.Add(BuildQuerySchemeInfo(Of ResourceQueryScheme)(manager, nextDataSource, nextTargetObject, options))
                    Case TypeOf nextTargetObject Is Variables.IVariableComponent
                        scheme.SchemeParts.Add(BuildQuerySchemeInfo(Of Variables.VariableQueryScheme)(manager, nextDataSource, nextTargetObject, options))
                    Case TypeOf nextTargetObject Is ObjectProperty
                        scheme.SchemeParts.Add(BuildQuerySchemeInfo(Of ObjectPropertyQueryScheme)(manager, nextDataSource, nextTargetObject, options))
                    Case TypeOf nextTargetObject Is ComponentViewModel
                        scheme.SchemeParts.Add(BuildQuerySchemeInfo(Of ViewModelQueryScheme)(manager, nextDataSource, nextTargetObject, options))
                End Select

            Next

            ' Reached when the path was empty, since the loop then adds nothing.
            If scheme.SchemeParts.Count = 0 Then
                Throw New InvalidOperationException(String.Format("{0} cannot build query for object of type {1}", Me.GetType.FullName, targetObject.GetType.FullName))
            End If

            'format complex queryscheme
            Return QuerySchemeFormatingHelper.FormatComplexQueryScheme(scheme)

        End Function

        ''' <summary>
        ''' Returns a root-first list ending at targetObject, or an empty list when no chain to the
        ''' root exists; a Nothing target falls to Case Else and also gives an empty list.
        ''' </summary>
        Public Function BuildSchemeableObjectPath(ByVal rootDataSource As Object, ByVal targetObject As Object) As List(Of Object)

            'create path
            Dim path As New List(Of Object)

            Select Case True
                Case TypeOf targetObject Is ObjectProperty

                    'add target node model object
                    path.Add(targetObject)

                    'try to find nearest owner
                    Dim ownerTargetObject As ObjectProperty = targetObject
                    Dim nearestOwner As Object = Nothing

                    'solve nearest owner
                    Dim o As Object = ownerTargetObject.NearestOwner(GetType(ComponentViewModel),
                                                                     GetType(ResourceUsageInfo),
                                                                     GetType(Variables.IVariableComponent))
                    ' Climbs while the found owner is a view model whose own owner is a property,
                    ' keeping only the last owner found, so intermediate view models are not put
                    ' in the path. Example: property P1 owned by view model V, whose owner is
                    ' property P2 under resource R, ends with nearestOwner = R, and the path
                    ' becomes [root, R, P1].
                    Do While o IsNot Nothing
                        nearestOwner = o

                        'continue only with a view model owned by a property (its model can be the group property)
                        If Not TypeOf o Is ComponentViewModel OrElse Not TypeOf o.Owner Is ObjectProperty Then
                            Exit Do
                        End If

                        o = CType(o.Owner, ObjectProperty).NearestOwner(GetType(ComponentViewModel),
                                                                        GetType(ResourceUsageInfo),
                                                                        GetType(Variables.IVariableComponent))
                    Loop


                    'solve owner path
                    If nearestOwner Is Nothing Then
                        path = New List(Of Object)
                    Else
                        Dim ownerPath = BuildSchemeableObjectPath(rootDataSource, nearestOwner)
                        If ownerPath.Count = 0 Then
                            path = New List(Of Object)
                        Else
                            'insert owner path first
                            path.InsertRange(0, ownerPath)
                        End If

                    End If

                Case TypeOf targetObject Is ComponentViewModel
                    'add target node model object
                    path.Add(targetObject)

                    'need to solve path to property owner
                    Dim ownerTargetViewModel As ComponentViewModel = targetObject 'owner node can either be a property (or group parent or a resource)

                    ' The view model is only reachable through its model object, which must itself
                    ' be a property or a resource; anything else empties the path.
                    If Not TypeOf ownerTargetViewModel.ModelObject Is ObjectProperty AndAlso Not TypeOf ownerTargetViewModel.ModelObject Is ResourceUsageInfo Then
                        'a inherited resource 
                        path = New List(Of Object)

                    Else
                        'solve owner path (only property node)
                        Dim ownerPath = BuildSchemeableObjectPath(rootDataSource, ownerTargetViewModel.ModelObject)
                        If ownerPath.Count = 0 Then
                            path = New List(Of Object)

                        Else
                            'insert owner path first
                            path.InsertRange(0, ownerPath)

                        End If
                    End If

                Case TypeOf targetObject Is ResourceUsageInfo
                    'add target resource model object
                    path.Add(targetObject)

                    ' Resources must sit directly under the root, so this case gives exactly
                    ' [root, resource] or nothing.
                    If Not TypeOf rootDataSource Is IResourceContainer Then
                        'cannot solve from project
                        path = New List(Of Object)
                    Else
                        path.Insert(0, rootDataSource)
                    End If

                Case TypeOf targetObject Is Variables.IVariableComponent
                    'add target variable
                    path.Add(targetObject)

                    ' Same rule as for resources: a variable gives [root, variable] only when the
                    ' root is a variable container.
                    If Not TypeOf rootDataSource Is Variables.IVariableContainer Then
                        'cannot solve from project
                        path = New List(Of Object)
                    Else
                        path.Insert(0, rootDataSource)
                    End If

                Case Else
                    'unknown target
                    path = New List(Of Object)
            End Select

            'return path
            Return path
        End Function

        ''' <summary>
        ''' Looks up the scheme instance registered with the manager for type T and pairs its Key
        ''' with the query that scheme builds for this single hop, passing the manager's query
        ''' context.
        ''' </summary>
        Public Function BuildQuerySchemeInfo(Of T As {IQueryScheme})(ByVal manager As QueryManager, ByVal dataSource As Object, ByVal targetObject As Object, ByVal options As QueryBuildingOptions) As SimpleQuerySchemeInfo

            'solve appropriate query scheme
            Dim scheme As T = manager.GetQueryScheme(Of T)()

            If scheme Is Nothing Then
                Throw New InvalidOperationException("Unrecongnized query scheme.")
            End If

            Dim key = scheme.Key
            Dim value = scheme.BuildObjectQuery(dataSource, targetObject, manager.QueryContext, options)

            'return queryschemeinfo
            Return New SimpleQuerySchemeInfo(key, value)
        End Function

    End Class
End Namespace
