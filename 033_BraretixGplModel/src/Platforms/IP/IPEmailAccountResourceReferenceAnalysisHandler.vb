' Finds notification class recipients that point at an IP email account, matching each recipient's
' account number to the account's position, and records each match in the shared analysis result.
' The returned flag tells the caller whether any match was found.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
Public Class IPEmailAccountResourceReferenceAnalysisHandler : Inherits ObjectReferenceAnalysisHandler
  Public Overrides Function AnalyzeReferences(analyzer As Model.ReferenceAnalyzer,
                                              referenceable As Model.IReferenceable,
                                              result As Model.ReferenceAnalysisResult) As Boolean
    Dim hasReference As Boolean = False


    ' Any other referenceable type skips the scan and returns False without touching the result.
    If (TypeOf referenceable Is IPEmailAccountResource) Then
      ' Every notification class resource in the project is scanned.
      Dim listOfNotificationClass As List(Of BacnetIPNotificationClassResource) = analyzer.Project.ResourceManager.GetResources(Of BacnetIPNotificationClassResource)(True)
      For Each notificationClassResource In listOfNotificationClass


        For Each bacnetIPEmailRecipient In notificationClassResource.EmailRecipients.Value
          ' Outside Model scope only the first matching recipient is recorded.
          If (Not hasReference OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global) Then
            ' AccountNumber counts from 1 while Index counts from 0. The account with Index 2
            ' matches recipients with AccountNumber 3.
            If (bacnetIPEmailRecipient.AccountNumber.Value = CType(referenceable, IPEmailAccountResource).Index + 1) Then
              ' Each match adds its own entry under the account's key, so under Global scope a
              ' list holding the account twice yields two entries.
              result.References(referenceable).Add(New IPEmailRecipientReferenceInfo(referenceable, CType(referenceable, IPEmailAccountResource), bacnetIPEmailRecipient))
              hasReference = True
            End If
          End If
        Next

      Next
    End If

    ' False when nothing matched or the referenceable was not an email account.
    Return hasReference
  End Function

End Class
End Namespace
