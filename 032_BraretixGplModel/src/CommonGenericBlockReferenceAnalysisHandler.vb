''' <summary>
''' Reports the generic block type associated with a searched resource type, for use by the replace
''' action.
''' </summary>
Public Class CommonGenericBlockReferenceAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler

    ''' <summary>
    ''' The resource type to generic block type mappings, for quick lookup of resource type association
    ''' with a generic block (Supports Inheritance).
    ''' </summary>
    ''' <remarks>Key: resource base type, Value: GenericBlock's prime block type.</remarks>
    Private m_ResourceGenericBlockTypeMappings As Dictionary(Of Type, Type)

    ''' <summary>
    ''' Creates a new CommonGenericBlockReferenceAnalysisHandler.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overrides Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean
        ' The mapping is built once, on first use, from the project passed then; later shapes or
        ' other projects reuse it unchanged.
        If (m_ResourceGenericBlockTypeMappings Is Nothing) Then
            InitializeResourceGenericBlockTypeMappings(analyzer.Project)
        End If

        '' If the searched resource is associated to a GenericBlock.
        If (m_ResourceGenericBlockTypeMappings.ContainsKey(referenceable.GetType())) Then

            result.References(referenceable).Add(New ReferenceGenericBlockInfo(referenceable, referenceable, m_ResourceGenericBlockTypeMappings(referenceable.GetType())))

        End If

        ' Always False, even when a reference was added, so this handler never counts as a match.
        Return False
    End Function

    ''' <summary>
    ''' Gets the resource type associated to a shape. If this is a generic block, stores the GenericBlock type
    ''' so in case of replace action, we be able to hide the generic block and show the class to the user.
    ''' </summary>
    ''' <param name="shape">The shape.</param>
    ''' <returns>The resource type associated with the shape.</returns>
    Private Function GetGenericBlockAssociatedResourceType(shape As Shapes.Shape) As Type
        '' Necessary for replace action.
        Dim genericBlock = TryCast(shape, IGenericBlock)
        ' Stays Nothing when the shape is not a generic block or its prime block is not an
        ' ILimitedResource.
        Dim resourceTypeAsOpenFieldBlock As Type

        If (genericBlock IsNot Nothing) Then
            ' The prime block type needs a public parameterless constructor and must be a Block,
            ' or this throws.
            Dim block As Shapes.Blocks.Block = CType(Activator.CreateInstance(genericBlock.GetPrimeBlockType()), Shapes.Blocks.Block)

            resourceTypeAsOpenFieldBlock = TryCast(block, Shapes.Blocks.ILimitedResource)?.ResourceType
        End If

        Return resourceTypeAsOpenFieldBlock
    End Function

    ''' <summary>
    ''' Initializes the resource generic block type mappings used for quick lookup to a generic block shape.
    ''' </summary>
    ''' <param name="project">The project instance.</param>
    Private Sub InitializeResourceGenericBlockTypeMappings(project As Project)
        Dim differentShapeTypes = New List(Of Type)()

        m_ResourceGenericBlockTypeMappings = New Dictionary(Of System.Type, System.Type)()

        For Each doc In project.Documents
            If (TypeOf doc Is DrawingDocument) Then
                For Each shape In CType(doc, DrawingDocument).Shapes
                    ' Only the first shape of each type is examined; other shapes of that type add
                    ' nothing.
                    If (Not differentShapeTypes.Contains(shape.[GetType]())) Then
                        differentShapeTypes.Add(shape.[GetType]())

                        If (TypeOf shape Is IGenericBlock) Then
                            ' A later shape type with the same resource type overwrites the
                            ' earlier mapping.
                            Dim resourceType = GetGenericBlockAssociatedResourceType(shape)
                            If (resourceType IsNot Nothing) Then
                                m_ResourceGenericBlockTypeMappings(resourceType) = shape.[GetType]()
                            End If
                        End If
                    End If
                Next
            End If

        Next
    End Sub

End Class
