' Finds alarm providers whose alarm uses a given notification class, and records an alarm
' reference for each. The stored class number is compared directly with the class resource's
' index, which is the same value IPAlarmReferenceInfo writes back on update.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
  Public Class IPNotificationClassReferenceAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler

    Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
      Dim isAnalysisSuccessful As Boolean = False

      If TypeOf referenceable Is BacnetIPNotificationClassResource Then
        Dim alarmProviders As List(Of IBacnetIPAlarmProvider) = analyzer.Project.ResourceManager.GetResources(Of IBacnetIPAlarmProvider)(True)
        For Each alarmProvider As IBacnetIPAlarmProvider In alarmProviders
          ' Outside global scope, the first matching provider ends recording.
          If Not isAnalysisSuccessful OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global Then
            ' Providers with no alarm property or no alarm value are skipped before the
            ' notification class is read.
            If alarmProvider.AlarmProperty IsNot Nothing AndAlso alarmProvider.AlarmProperty.Value IsNot Nothing AndAlso alarmProvider.AlarmProperty.Value.NotificationClass.Value = CType(referenceable, BacnetIPNotificationClassResource).Index Then
              result.References(referenceable).Add(New IPAlarmReferenceInfo(referenceable, CType(referenceable, BacnetIPNotificationClassResource), alarmProvider))
              isAnalysisSuccessful = True
            End If
          End If
        Next
      End If

      Return isAnalysisSuccessful
    End Function
  End Class

End Namespace
