' Lists resources and finds one by its type and index.
Namespace Configuration
Public Interface IResourceContainer

    ReadOnly Property Resources As IEnumerable(Of ResourceUsageInfo)

    Function GetResource(type As Type, index As Integer) As ResourceUsageInfo

End Interface
End Namespace
