''' <summary>
''' Looks bindings up on the view-model object of the property container when one exists, and on the
''' container itself otherwise.
''' </summary>
Public Class CommonVariableOnViewModelReferenceAnalysisHandler
    Inherits CommonVariableReferenceAnalysisHandler

    Protected Overrides Function GetBindings(project As Project, referenceable As [Shared].Properties.IObjectPropertyContainer) As List(Of [Shared].Bindings.IBinding)
        Dim vm = project.ViewModelManager.GetViewModelObject(referenceable)
        If (vm IsNot Nothing) Then
            Return MyBase.GetBindings(project, vm)
        End If

        Return MyBase.GetBindings(project, referenceable)
    End Function
End Class

Partial Public Class CommonResourceOnBlockReferenceAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler

    Public Overrides Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean
        Return IsResourceReferencedOnBlock(analyzer, referenceable, result)
    End Function

End Class

Partial Public Class CommonIResourceReferrerReferenceAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler

    ''' <summary>
    ''' Returns True when some referrer other than referenceable itself refers to a resource usage
    ''' owned by referenceable.
    ''' </summary>
    Public Overrides Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean
        Dim match = False

        '' Here we will get a list of all the resource usage object which are owned
        '' by the analysed referenceable object parent or current referenceable.
        '' We will then look if any other IResourceReferrer uses one of those resource usages.
        '' If it's the case, then we add the referrer in the list of reference.

        '' Only continue, if the object (checked in the analyzer) has a parent which is a resource usage.
        Dim analysedObjects = GetOwnershipRelationChildrenResources(Of Configuration.ResourceUsageInfo)(referenceable)
        ' With no owned resource usages, no referrer is examined and False is returned.
        If (analysedObjects.Count > 0) Then

            '' Get other resources that reference resources
            Dim resourceReferrers = analyzer.Project.ResourceManager.GetResources(Of Configuration.IResourcesReferrer)(True)

            For Each resourceReferrer In resourceReferrers

                ' Each pair holds the referred ResourceUsageInfo as Key and the contexts list that
                ' is stored in the reference info as Value.
                For Each referredResource In resourceReferrer.GetReferredResources()
                    '' If we want all references or we find a reference
                    If (result.Query.Options.Scope = ReferenceAnalysisScope.Global OrElse Not match) Then
                        '' Check if we found resource.
                        If (analysedObjects.Contains(referredResource.Key) AndAlso
                           resourceReferrer IsNot referenceable) Then

                            '' The resource referrer object contains the specific resource.
                            result.References(referenceable).Add(New CommonIReferrerBindingReferenceInfo(referenceable, referredResource.Key, referredResource.Value, resourceReferrer))
                            ' Under a scope other than All, the loops keep running after this, but
                            ' no further reference is added.
                            match = True
                            ' Leaves only the inner loop, so each referrer is added at most once
                            ' even if it refers to several owned usages.
                            Exit For
                        End If
                    End If
                Next
            Next
        End If

        Return match
    End Function
End Class

Partial Public Class CommonVariableReferenceAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler
    ''' <summary>
    ''' Adds one reference per binding found on each owned resource usage that is a property
    ''' container.
    ''' </summary>
    Public Overrides Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean

        Dim match = False

        ' A referenceable that is not a property container returns False without any lookup.
        If (TypeOf referenceable Is [Shared].Properties.IObjectPropertyContainer) Then

            '' With the help of the resource manager, get the parent of the property.
            Dim fcus = GetOwnershipRelationChildrenResources(Of Configuration.ResourceUsageInfo)(referenceable)

            '' If we have a function control unit
            If (fcus.Count > 0) Then
                ' Scope is checked per usage, not per binding: outside All, the first usage with
                ' bindings adds all of its bindings and later usages add none.
                For Each fcu In fcus

                    ' Owned usages that are not property containers are skipped.
                    Dim deviceProperty = TryCast(fcu, [Shared].Properties.IObjectPropertyContainer)

                    If (deviceProperty IsNot Nothing) Then
                        '' Get incoming bindings per project (if the output is on viewmodel).
                        Dim outgoingBindings = GetBindings(analyzer.Project, deviceProperty)

                        '' If we want all references or we find a reference
                        If ((match = False OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global) AndAlso
                           outgoingBindings.Count > 0) Then
                            '' Get all bindings on that property.
                            For Each b In outgoingBindings

                                result.References(referenceable).Add(New CommonVariableBindingReferenceInfo(referenceable, fcu, b))
                                match = True
                            Next
                        End If
                    End If

                Next
            End If

        End If

        Return match
    End Function

    ''' <summary>
    ''' Overridable so a subclass can choose which object the bindings are read from.
    ''' </summary>
    Protected Overridable Function GetBindings(project As Project, referenceable As [Shared].Properties.IObjectPropertyContainer) As List(Of [Shared].Bindings.IBinding)
        '' Get incoming bindings less direction triggers callaback and exposed bindings.
        Return [Shared].Properties.ObjectPropertyBindingHelper.GetContainerIncommingBindings(referenceable, True, False)
    End Function
End Class

''' <summary>
''' Finds blocks on drawing documents whose limited resource has the same type and index as the
''' searched resource.
''' </summary>
Public Class CommonILimitedResourceReferenceAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler

    ''' <summary>
    ''' The types of the limited resource.
    ''' </summary>
    Private m_ILimitedResourceTypes As List(Of Type)

    ''' <summary>
    ''' Creates a CommonILimitedResourceReferenceAnalysisHandler.
    ''' </summary>
    ''' <param name="types">The types of the limited resource.</param>
    Public Sub New(types() As Type)
        ' The given types are copied into a new list, so later changes to the array are not seen;
        ' a null array throws here.
        m_ILimitedResourceTypes = New List(Of Type)

        m_ILimitedResourceTypes.AddRange(types)
    End Sub

    Public Overrides Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean

        Dim match = False

        ' The runtime type must be one of the listed types exactly; subclasses of a listed type do
        ' not match.
        If (m_ILimitedResourceTypes.Contains(referenceable.GetType())) Then
            For Each doc In analyzer.Project.Documents
                If (match = False OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global) Then
                    If (TypeOf doc Is DrawingDocument) Then
                        For Each shape In CType(doc, DrawingDocument).Shapes
                            Dim imbu As Shapes.Blocks.ILimitedResource

                            imbu = TryCast(shape, Shapes.Blocks.ILimitedResource)
                            If (match = False OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global) Then
                                ' The cast requires every listed type to be a ResourceUsageInfo,
                                ' otherwise InvalidCastException.
                                If (imbu IsNot Nothing AndAlso imbu.ResourceType Is referenceable.GetType() AndAlso imbu.Index = CType(referenceable, Configuration.ResourceUsageInfo).Index) Then
                                    result.References(referenceable).Add(New BlockReferenceInfo(referenceable, shape))
                                    match = True
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End If

        Return match
    End Function

End Class
