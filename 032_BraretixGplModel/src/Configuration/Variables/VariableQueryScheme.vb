' Implements IQueryScheme for variable components held in an IVariableContainer, turning a
' component into a query string and back. BuildObjectQuery writes either one element per level of
' the component's path or a single full-name element. ResolveObjectFromQuery reads the elements
' back using the same representation, either walking the VariableTree from its root or searching
' the flattened tree. Both directions compare names without regard to case. Both throw when the
' data source, target or query does not fit. The Key given at construction identifies the scheme.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Collections.Trees.Extensions
Imports Braretix.Shared.Queries

Namespace Configuration.Variables
    Public Class VariableQueryScheme
        Implements IQueryScheme

        Private m_Key As String
        Public ReadOnly Property Key As String Implements IQueryScheme.Key
            Get
                Return m_Key
            End Get
        End Property

        Public Sub New(key As String)
            m_Key = key
        End Sub

        Public Function BuildObjectQuery(dataSource As Object, targetObject As Object, context As Object, options As QueryBuildingOptions) As String Implements IQueryScheme.BuildObjectQuery
            If TypeOf dataSource Is IVariableContainer = False Then
                Throw New InvalidOperationException($"{Me.GetType().FullName} cannot build query from data source of type {dataSource.GetType().FullName}")
            End If

            Dim variableComponent = TryCast(targetObject, IVariableComponent)
            If variableComponent Is Nothing Then
                Throw New InvalidOperationException($"{Me.GetType().FullName} cannot build query for object of type {targetObject.GetType().FullName}")
            End If

            Dim result As New System.Text.StringBuilder()
            Dim writer As New QueryWriter(result)

            Select Case options.RepresentationMode
                Case QueryRepresentation.Hierarchical
                    ' Ancestors are reversed and the component itself is appended, so elements go
                    ' out root-first, the order in which ResolveObjectFromQuery descends.
                    ' Ancestors that are not IVariableComponent are dropped by OfType. For a
                    ' component B under A, the query holds A then B.
                    Dim ancestorComponents = New List(Of IVariableComponent)(variableComponent.Ancestors().Reverse().OfType(Of IVariableComponent))
                    ancestorComponents.Add(variableComponent)

                    For Each ancestorComponent In ancestorComponents
                        Dim ancestorComponentNameInfo As New QueryIdentifierInfo(ancestorComponent.Name, QueryRepresentation.Hierarchical)
                        writer.WriteElement(ancestorComponentNameInfo)
                    Next
                Case QueryRepresentation.FullName
                    ' The full name is written as-is, so the full name on its own must identify
                    ' the component.
                    Dim ancestorComponentNameInfo As New QueryIdentifierInfo(variableComponent.FullName.Value, QueryRepresentation.FullName)
                    writer.WriteElement(ancestorComponentNameInfo)
                Case Else
                    Throw New InvalidOperationException($"Unsuported QueryRepresenation of {options.RepresentationMode.ToString()}")
            End Select

            Return result.ToString()
        End Function

        Public Function ResolveObjectFromQuery(dataSource As Object, context As Object, query As String) As Object Implements IQueryScheme.ResolveObjectFromQuery
            Dim variableContainer As IVariableContainer = TryCast(dataSource, IVariableContainer)
            If variableContainer Is Nothing Then
                Throw New InvalidOperationException($"{Me.GetType().FullName} cannot resolve query from data source of type {dataSource.GetType().FullName}")
            End If

            Dim reader As New QueryReader(query)
            ' The first element's representation mode decides how the whole query is read, and an
            ' empty query is rejected as invalid.
            Dim currentElement = reader.ReadElement()
            If currentElement Is Nothing Then
                Throw New InvalidQueryException($"{Me.GetType().FullName} cannot resolve variable from provided query form : {query}")
            End If

            Dim result As IVariableComponent = Nothing

            Select Case currentElement.Name.RepresentationMode
                Case QueryRepresentation.Hierarchical
                    Dim currentContainer As ITreeNodeContainer(Of IVariableComponent) = variableContainer.VariableTree
                    ' Each element narrows the search to the children of the previous match, and
                    ' the last match becomes the result. A missing name throws
                    ' ObjectNotFoundException rather than returning Nothing.
                    While currentElement IsNot Nothing
                        currentContainer = ResolveVariableFromComponentName(currentContainer, currentElement.Name.Value)
                        currentElement = reader.ReadElement()
                    End While
                    result = currentContainer
                Case QueryRepresentation.FullName
                    result = ResolveVariableFromFullName(variableContainer.VariableTree, currentElement.Name.Value)

                    ' A full-name query must hold exactly one element; anything after it makes the
                    ' query invalid.
                    If reader.ReadElement() IsNot Nothing Then
                        Throw New InvalidQueryException($"{Me.GetType().FullName} cannot resolve variable from provided query form : {query}")
                    End If
                Case Else
                    Throw New InvalidOperationException($"Unsuported QueryRepresenation of {currentElement.Name.RepresentationMode.ToString()}")
            End Select

            Return result
        End Function

        Private Function ResolveVariableFromFullName(container As ITreeNodeContainer(Of IVariableComponent), variableFullName As String) As IVariableComponent
            ' The first component in FlattenNodes order whose full name matches, ignoring case,
            ' wins. Later components with the same full name cannot be reached by this form.
            For Each var As IVariableComponent In container.FlattenNodes()
                If String.Equals(var.FullName.Value, variableFullName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return var
                End If
            Next
            Throw New ObjectNotFoundException($"Failed to resolve variable component of name: '{variableFullName}'")
        End Function

        Private Function ResolveVariableFromComponentName(container As ITreeNodeContainer(Of IVariableComponent), componentName As String) As IVariableComponent
            ' Only direct children are searched, ignoring case, and the first match wins.
            Dim resolvedVariableComponent As IVariableComponent = container.ChildNodes.FirstOrDefault(Function(v) String.Equals(v.Name, componentName, StringComparison.InvariantCultureIgnoreCase))
            If resolvedVariableComponent Is Nothing Then
                ' The error names the parent's full name, or "Variables Root" when the parent is
                ' the tree itself rather than a component.
                Dim containerVariableName = "Variables Root"

                Dim containerVariableComponet = TryCast(container, IVariableComponent)
                If containerVariableComponet IsNot Nothing Then
                    containerVariableName = containerVariableComponet.FullName.Value
                End If

                Throw New ObjectNotFoundException($"Failed to resolve variable component of name '{ componentName }' under {containerVariableName}.")
            End If
            Return resolvedVariableComponent
        End Function

    End Class
End Namespace
