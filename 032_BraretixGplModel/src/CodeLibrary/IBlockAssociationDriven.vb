' Declares a settable ResourceUsageInfo predicate and a per-resource test for block association.
Imports Braretix.Gpl.Model.Configuration

Namespace CodeLibrary
    Public Interface IBlockAssociationDriven
        Property BlockAssociationPredicate() As Predicate(Of ResourceUsageInfo)
        Function IsAssociatedWithBlock(ByVal resource As ResourceUsageInfo) As Boolean
    End Interface
End Namespace
