' Finds association-type references for IP resources, records them in the analysis result and
' returns whether any were found. Only ResourceUsageInfo objects are examined, and the branch is
' picked by the resource's type or by whether it owns manageable relations. Outside the global
' scope, most branches stop adding after the first hit, while the global scope collects every
' match.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
Public Class IPAssociationRelationReferenceAnalysisHandler : Inherits ObjectReferenceAnalysisHandler
  Public Overrides Function AnalyzeReferences(analyzer As Model.ReferenceAnalyzer,
                                              referenceable As Model.IReferenceable,
                                              result As Model.ReferenceAnalysisResult) As Boolean


    ' Anything that is not a ResourceUsageInfo returns False without touching the result.
    If (Not TypeOf (referenceable) Is ResourceUsageInfo) Then
      Return False
    End If


    Dim hasReference As Boolean = False


    ' Only the first Case whose test is True runs, so a resource matching several tests is handled
    ' by the earliest one. The manageable-owner check is reached only for types not caught by the
    ' Cases above it.
    Select Case True
      Case TypeOf referenceable Is BacnetIPIOModuleResource
        Dim ioModule As BacnetIPIOModuleResource = referenceable
        ' This branch has no scope check: every floating output of the module is recorded twice,
        ' once as a floating pair and once as a plain relation.
        For Each floatingOutput As BacnetIPFloatingOutputResource In ioModule.GetFloatingOutputResources()
          result.References(referenceable).Add(New IPFloatingPairReferenceInfo(referenceable, floatingOutput))
          result.References(referenceable).Add(New ResourceRelationReferenceInfo(referenceable, floatingOutput))
          hasReference = True
        Next

      Case TypeOf referenceable Is BacnetIPHardwareOutputResource
        Dim hardwareOutput As BacnetIPHardwareOutputResource = referenceable
        For Each relation As ResourceRelationship In hardwareOutput.GetRelationsAsTarget()

          ' hasReference starts False, so the first match is always added; in a non-global scope
          ' the later relations are still looped over but skipped.
          If (Not hasReference OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global) Then
            If (relation.Type = ResourceRelationshipType.Association AndAlso
              TypeOf relation.FromResource Is BacnetIPFloatingOutputResource) Then
              result.References(referenceable).Add(New IPFloatingPairReferenceInfo(referenceable, relation.FromResource))
              hasReference = True
            End If
          End If

        Next

      Case TypeOf referenceable Is IPSmartVueSceneConfigurationResource
        If (IsResourceReferencedOnBlockAssociationRelationIncluded(analyzer, referenceable, result, New List(Of Type)(New Type() {GetType(IPSmartVueSceneConfigurationResource)}))) Then
          hasReference = True


        End If

      Case TypeOf referenceable Is BacnetIPVavActuatorPositionResource
        Dim actuator As BacnetIPVavActuatorPositionResource = referenceable
        ' Relations in either direction count: the command resource at the other end becomes the
        ' reference, whichever side it sits on.
        Dim relations As List(Of ResourceRelationship) = actuator.GetAllRelations()
        For Each relation As ResourceRelationship In relations

          If (Not hasReference OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global) Then

            If (TypeOf relation.FromResource Is BacnetIPVavActuatorCommandResource) Then
              result.References(referenceable).Add(New ResourceRelationReferenceInfo(referenceable, relation.FromResource))
              hasReference = True
            ElseIf (TypeOf relation.ToResource Is BacnetIPVavActuatorCommandResource) Then
              result.References(referenceable).Add(New ResourceRelationReferenceInfo(referenceable, relation.ToResource))
              hasReference = True
            End If


          End If

        Next

      Case ManageableRelationHelper.IsManageableRelationOwner(referenceable)

        Dim manageableRelationTypes As List(Of Type) = ManageableRelationHelper.GetManageableOwneredTypes(referenceable)

        For Each relation As ResourceRelationship In CType(referenceable, ResourceUsageInfo).GetRelationsAsSource()

          If (Not hasReference OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global) Then

            ' List.Contains compares Type objects for equality, so only the exact types returned
            ' by the helper match, not types derived from them.
            If (manageableRelationTypes.Contains(relation.ToResource.GetType)) Then
              result.References(referenceable).Add(New ResourceRelationReferenceInfo(referenceable, relation.ToResource))
              hasReference = True
            End If

          End If

        Next


        '------------------------------------------------------------------------------------------------------------------------------ BacnetIPFloatingOutputResource to BacnetIPFloatingOutputResource (Associationes Relation)
      Case TypeOf referenceable Is BacnetIPFloatingOutputResource
        ' A floating output is recorded as a floating pair with itself, so this branch always
        ' produces a reference.
        result.References(referenceable).Add(New IPFloatingPairReferenceInfo(referenceable, referenceable))
        hasReference = True

    End Select


    Return hasReference
  End Function
End Class
End Namespace
