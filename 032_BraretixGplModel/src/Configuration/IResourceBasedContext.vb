' Ties an implementer to one resource, exposed as ResourceUsageInfo.
Namespace Configuration
Public Interface IResourceBasedContext

    ReadOnly Property Resource As ResourceUsageInfo

End Interface
End Namespace
