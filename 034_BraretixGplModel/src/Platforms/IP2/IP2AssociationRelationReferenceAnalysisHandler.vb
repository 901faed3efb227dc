Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace Platforms.IP2
    ''' <summary>
    ''' Helps with references to a relation reference from outside the referencing resource.
    ''' </summary>
    Public Class IP2AssociationRelationReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

        ''' <summary>
        ''' Analyzes references to <paramref name="referenceable">a referenceable object.</paramref>
        ''' </summary>
        ''' <param name="analyzer">The object that performs the reference analysis.</param>
        ''' <param name="referenceable">The referenceable object on which references will be analyzed.</param>
        ''' <param name="result">The reference analysis result where the references found will be located.</param>
        ''' <returns>True if the references were analyze by the implementation of the analysis handler, False otherwise.</returns>
        Public Overrides Function AnalyzeReferences(analyzer As Model.ReferenceAnalyzer, referenceable As Model.IReferenceable, result As Model.ReferenceAnalysisResult) As Boolean
            ' Our resources only care about their references
            If Not TypeOf referenceable Is ResourceUsageInfo Then Return False

            ' Look for any 'link to value' resource instance that implements IP2BacnetNetworkPolicyResource 
            ' by cheking if two or more resource instances are associated to one another

            Dim relationReferenceFound As Boolean = False
            ' Other ResourceUsageInfo types return False, so another handler can analyze them.
            If TypeOf referenceable Is IP2BacnetNetworkPolicyResource Then

                For Each relation In CType(CType(referenceable, IP2BacnetNetworkPolicyResource), ResourceUsageInfo).GetRelationsAsTarget()
                    ' WORKAROUND: Only one reference is expected.
                    If relationReferenceFound AndAlso Not result.Query.Options.Scope = ReferenceAnalysisScope.Descendants Then
                        ' After the first match, the remaining relations are skipped unless the
                        ' scope is Descendants, where every matching association is added.
                        Continue For
                    End If

                    ' Only associations that come from a network value resource count. Other
                    ' relation types or sources are ignored.
                    If relation.Type = ResourceRelationshipType.Association AndAlso TypeOf relation.FromResource Is IP2BacnetNetworkValueResource Then
                        ' Add the bacnet network value resource instance as foreign reference to the content element of the resource.

                        result.References(referenceable).Add(New ResourceRelationReferenceInfo(referenceable, relation.FromResource))
                        relationReferenceFound = True
                    End If
                Next
            End If

            ' True only when at least one reference was added, even if the target type matched.
            Return relationReferenceFound
        End Function
    End Class

End Namespace
