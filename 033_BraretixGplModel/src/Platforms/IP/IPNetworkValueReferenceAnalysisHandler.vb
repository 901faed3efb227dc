' Finds network value resources that target an object owned by the referenceable on the local
' device, and records a reference for each match. It follows the same pattern as the live-variable
' handler, but scans resources instead of variables. Targets are matched by building an
' ObjectIdentifier from the stored object type and instance.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Bacnet

Namespace Platforms.IP
  Public Class IPNetworkValueReferenceAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler

    Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
      Dim isAnalysisSuccessful As Boolean = False

      Dim ownershipRelationChildrenResources As List(Of BacnetIPObjectResource) = GetOwnershipRelationChildrenResources(Of BacnetIPObjectResource)(referenceable)

      ' With no owned objects nothing can match, so the method returns False without scanning.
      If ownershipRelationChildrenResources.Count > 0 Then
        For Each networkinValueResource As Configuration.IP.BacnetIPNetworkValueResource In analyzer.Project.ResourceManager.GetResources(Of Configuration.IP.BacnetIPNetworkValueResource)(True)
          ' In non-global scope only the first match is recorded; the loops keep running but skip
          ' further work.
          If Not isAnalysisSuccessful OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global Then
            ' Only targets on the local device can point at one of the owned objects.
            If networkinValueResource.IsUsingLocalDevice Then
              Dim identifier As New ObjectIdentifier(networkinValueResource.Target.Value.ObjectType.Value, networkinValueResource.Target.Value.ObjectInstance.Value)

              For Each objectResource As BacnetIPObjectResource In ownershipRelationChildrenResources
                If Not isAnalysisSuccessful OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global Then
                  If objectResource.GetObjectIdentifier() = identifier Then
                    result.References(referenceable).Add(New IPNetworkValueResourceReferenceInfo(referenceable, objectResource, networkinValueResource))
                    isAnalysisSuccessful = True
                  End If
                End If

              Next
            End If
          End If
        Next
      End If
      Return isAnalysisSuccessful
    End Function
  End Class

End Namespace
