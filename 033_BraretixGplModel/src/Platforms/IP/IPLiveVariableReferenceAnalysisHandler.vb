' Finds live BACnet variables that target an object owned by the referenceable on the local
' device, and records a reference for each match. Each variable's stored object type and instance
' are combined into an ObjectIdentifier. That identifier is compared with the identifier of every
' owned object.
Imports Braretix.Gpl.Model.Configuration.Common.Variables
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Bacnet

Namespace Platforms.IP
  Public Class IPLiveVariableReferenceAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler

    Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
      Dim isAnalysisSuccessful As Boolean = False

      Dim ownershipRelationChildrenResources As List(Of BacnetIPObjectResource) = GetOwnershipRelationChildrenResources(Of BacnetIPObjectResource)(referenceable)

      ' Without owned objects nothing can match, so the scan over variables is skipped.
      If ownershipRelationChildrenResources.Count > 0 Then
        For Each liveVariable As LiveBacnetVariable In analyzer.Project.VariableManager.GetVariables(Of LiveBacnetVariable)()
          ' Outside global scope, recording stops after the first match; the loops keep running
          ' but do nothing more. In global scope every match is recorded.
          If Not isAnalysisSuccessful OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global Then
            ' Variables aimed at other devices are ignored, because only local targets can name an
            ' owned object.
            If liveVariable.Target.Value.UseLocalDevice.Value Then
              Dim identifier As New ObjectIdentifier(liveVariable.Target.Value.ObjectType.Value, liveVariable.Target.Value.ObjectInstance.Value)

              For Each objectResource As BacnetIPObjectResource In ownershipRelationChildrenResources
                If Not isAnalysisSuccessful OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global Then
                  If objectResource.GetObjectIdentifier() = identifier Then
                    result.References(referenceable).Add(New IPLiveVariableReferenceInfo(referenceable, objectResource, liveVariable))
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
