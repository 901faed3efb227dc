Namespace Configuration
Public Interface IResourcesReferrer

    ReadOnly Property SupportsResourcesReference As Boolean
    ''' <summary>
    ''' Maps each referenced resource to every element referring to it. A single resource may have
    ''' several referring elements.
    ''' </summary>
    Function GetReferredResources() As Dictionary(Of ResourceUsageInfo, List(Of IResourceBasedContext))

    ''' <param name="context">The element holding the resource that has been renumbered</param>
    ''' <param name="res">The resource informations</param>
    Sub ChangeResourceReference(context As IResourceBasedContext, res As ResourceUsageInfo)

End Interface
End Namespace
